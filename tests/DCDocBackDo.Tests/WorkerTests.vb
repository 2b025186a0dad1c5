Imports System.IO
Imports Xunit

''' <summary>
''' Each job of the worker, started as the main program starts it: a process with one
''' tab-separated argument line and a list file of document paths.
''' </summary>
<Collection("worker")>
Public Class WorkerTests

    <Fact>
    Public Sub NoArgumentReportsOkAndQuits()
        SaveSetting(AppTitle, "Default", "BackDo", "busy")
        ' RunWorker clears BackDo before it starts the process, so the only way to read "ok" here
        ' is for the worker, started with no argument at all, to write it itself before it quits.
        Assert.Equal("ok", RunWorker(Nothing))
    End Sub

    <Fact>
    Public Sub UnlinkModeOverwritesSourceWithoutProtectionFieldsOrPictureLinks()
        Dim D = NewDir()
        Dim Doc = MakeRichDoc(Path.Combine(D, "rich.docx"))
        ' Field 2 set to "1" is what separates this run from the next test, which leaves it at "0"
        ' and finds its result in ExeDir rather than over the source.
        Assert.Equal("ok", RunWorker(Fields(ListOf(D, Doc), 2, "1", 4, "2")))
        Dim Xml = BodyXml(Doc)
        ' The DATE field is gone but its shown text stays in the body, so the field is replaced by
        ' its result, not deleted.
        Assert.Contains("field result", Xml)
        Assert.DoesNotContain("fldSimple", Xml)
        Assert.DoesNotContain("hlinkClick", Xml)
        ' The picture itself survives: only its click link is dropped, while the blip that embeds
        ' rIdP remains.
        Assert.Contains("blip", Xml)
        Using P = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(Doc, False)
            ' The settings part still exists after the run, but its DocumentProtection child does
            ' not, so protection was removed rather than the whole part.
            Assert.Null(P.MainDocumentPart.DocumentSettingsPart.Settings.GetFirstChild(Of DocumentFormat.OpenXml.Wordprocessing.DocumentProtection)())
        End Using
    End Sub

    <Fact>
    Public Sub WithoutOverwriteTheCopyGoesToTheWorkersFolder()
        Dim D = NewDir()
        ' A unique name is needed because the copy lands in ExeDir, which every run shares and
        ' which outlives the temporary folder.
        Dim Name = "copy" & Guid.NewGuid.ToString("N") & ".docx"
        Dim Doc = MakeRichDoc(Path.Combine(D, Name))
        ' Without field 2 the source must come back unchanged, as the next line checks.
        RunWorker(Fields(ListOf(D, Doc), 4, "2"))
        Assert.Contains("fldSimple", BodyXml(Doc))
        Dim Copy = Path.Combine(ExeDir, Name)
        Assert.DoesNotContain("fldSimple", BodyXml(Copy))
        ' The copy is deleted by hand, since ExeDir is not a throwaway folder.
        File.Delete(Copy)
    End Sub

    <Fact>
    Public Sub PropertyModesClearSetOrTakeTheTitleFromTheFileName()
        Dim D = NewDir()
        ' Mode 2 copies these two saved values into the document, so they must be set before the
        ' run.
        SaveSetting(AppTitle, "Default", "ProTitle", "saved title")
        SaveSetting(AppTitle, "Default", "ProAuthor", "saved author")
        Dim Cleared = MakeDoc(Path.Combine(D, "cleared.docx"), "x")
        Dim Saved = MakeDoc(Path.Combine(D, "saved.docx"), "x")
        ' The extra dot checks that only the last extension is cut, so "report.v2.docx" gives the
        ' title "report.v2".
        Dim Named = MakeDoc(Path.Combine(D, "report.v2.docx"), "x")
        ' Each document gets its own run because field 4 holds one property mode for the whole
        ' list.
        RunWorker(Fields(ListOf(D, Cleared), 2, "1", 4, "1"))
        RunWorker(Fields(ListOf(D, Saved), 2, "1", 4, "2"))
        RunWorker(Fields(ListOf(D, Named), 2, "1", 4, "3"))
        ' IsNullOrEmpty is used because a cleared title may read back either as Nothing or as "".
        Assert.True(String.IsNullOrEmpty(Title(Cleared)))
        Assert.Equal("saved title", Title(Saved))
        Using P = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(Saved, False)
            Assert.Equal("saved author", P.PackageProperties.Creator)
        End Using
        Assert.Equal("report.v2", Title(Named))
    End Sub

    <Fact>
    Public Sub EmptyMissingShortAndUnreadablePathsAreSkipped()
        Dim D = NewDir()
        Dim Doc = MakeRichDoc(Path.Combine(D, "kept.docx"))
        Dim Bad = Path.Combine(D, "bad.docx")
        File.WriteAllText(Bad, "not a document")
        Dim List = Path.Combine(D, "list.txt")
        ' In order, the list holds an empty line, a missing file, a path only four characters
        ' long, the real document, a file that is not a document, and a trailing line break.
        File.WriteAllText(List, vbCrLf & D.Replace("/", "\") & "\missing.docx" & vbCrLf & "a.do" & vbCrLf & Doc.Replace("/", "\") & vbCrLf & Bad.Replace("/", "\") & vbCrLf)
        ' "ok" shows that the bad entries did not stop the run.
        Assert.Equal("ok", RunWorker(Fields(List, 1, "5", 2, "1", 4, "2")))
        Assert.DoesNotContain("fldSimple", BodyXml(Doc))
        ' The unreadable file must not be rewritten or truncated.
        Assert.Equal("not a document", File.ReadAllText(Bad))
    End Sub

    ''' <summary>
    ''' The find/insert file: find texts, the letter v, the objects; each list separated by CR.
    ''' </summary>
    Private Function Insert(ByVal D As String, ByVal Mode As String, ByVal Objects As String, ByVal Shared8 As String) As String
        Dim Doc = MakeDoc(Path.Combine(D, "ins" & Mode & ".docx"), "see HOME page", "and WORK too")
        Dim FindFile = Path.Combine(D, "find" & Mode & ".txt")
        ' The file reads "HOME", CR, then "WORKv": the letter v ends the find list with no CR
        ' before it, and the objects follow it, also CR-separated. It is written with
        ' Encoding.UTF8, which puts a byte order mark first.
        File.WriteAllText(FindFile, "HOME" & vbCr & "WORK" & "v" & Objects, Text.Encoding.UTF8)
        ' Field 5 switches the find/insert job on, field 6 names the find file, field 7 picks the
        ' mode, and field 8 carries the single object that modes 1 and 2 use.
        RunWorker(Fields(ListOf(D, Doc), 2, "1", 5, "True", 6, FindFile, 7, Mode, 8, Shared8))
        Return Doc
    End Function

    <Fact>
    Public Sub FoundTextsBecomeHyperlinksToTheirObjects()
        ' In mode 0 each found text takes the object at the same position, so HOME gets the first
        ' address and WORK the second.
        Dim Doc = Insert(NewDir(), "0", "http://example.com/home" & vbCr & "http://example.com/work", "")
        Dim Xml = BodyXml(Doc)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Xml, "<w:hyperlink ").Count)
        ' Once quotes are stripped, the preserved run reads `<w:t xml:space=preserve>see </w:t>`.
        ' So "see " stays as its own run, ending just before the HOME link.
        Assert.Contains(">see <", Xml.Replace("""", ""))
        Using P = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(Doc, False)
            Dim Links = P.MainDocumentPart.HyperlinkRelationships.Select(Function(r) r.Uri.ToString()).ToList()
            Assert.Contains("http://example.com/home", Links)
            Assert.Contains("http://example.com/work", Links)
        End Using
    End Sub

    <Fact>
    Public Sub InsertModeOnePutsThePictureOfField8AtEachText()
        Dim D = NewDir()
        Dim Doc = Insert(D, "1", "", MakePng(Path.Combine(D, "pic.png")))
        Dim Xml = BodyXml(Doc)
        Assert.DoesNotContain("HOME", Xml)
        ' MakeDoc adds no pictures, so both blips come from the inserts, one per found text.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Xml, "<a:blip ").Count)
    End Sub

    <Fact>
    Public Sub InsertModeTwoPutsTheDocumentOfField8AtEachText()
        Dim D = NewDir()
        Dim Other = MakeDoc(Path.Combine(D, "other.docx"), "INSERTED BODY")
        ' The path is written with "\" because the main program writes paths that way.
        Dim Xml = BodyXml(Insert(D, "2", "", Other.Replace("/", "\")))
        Assert.DoesNotContain("HOME", Xml)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Xml, "INSERTED BODY").Count)
    End Sub

    ''' <summary>
    ''' Extracts the pictures of one document into LDir with the given type and colour fields.
    ''' </summary>
    Private Function Extract(ByVal Type As String, ByVal Gray As String, ByVal BlackWhite As String) As String
        Dim D = NewDir()
        Dim Doc = MakeRichDoc(Path.Combine(D, "pics.docx"))
        ' LDir is the root for extraction: pictures go into a subfolder named after the document,
        ' with a fixed infix and a counter in the file name.
        SaveSetting(AppTitle, "Default", "LDir", D)
        ' Field 14 turns extraction on, 15 gives the file type, 18 the DPI, 19 grey and 20 black
        ' and white.
        RunWorker(Fields(ListOf(D, Doc), 14, "True", 15, Type, 18, "150", 19, Gray, 20, BlackWhite))
        Return Path.Combine(D, "pics", "pics_提取的图片_0." & Type)
    End Function

    <Fact>
    Public Sub PicturesAreSavedUnderLDirInTheGivenTypeAndDpi()
        Dim Pic = Extract("jpeg", "False", "False")
        Using B As New Bitmap(New MemoryStream(File.ReadAllBytes(Pic)))
            Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, B.RawFormat.Guid)
            Assert.Equal(150, CInt(B.HorizontalResolution))
            ' Pixel (1,1) lies in the red half, and loose bounds allow for JPEG loss.
            Assert.True(B.GetPixel(1, 1).R > 200 And B.GetPixel(1, 1).B < 60)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyPicturesWiderAndTallerThanTheMinimumAreSaved()
        ' The picture is 144 by 96 pt, so 144 by 96 px at 72 DPI.
        Dim D = NewDir()
        Dim Doc = MakeRichDoc(Path.Combine(D, "pics.docx"))
        SaveSetting(AppTitle, "Default", "LDir", D)
        ' A minimum width of 144 equals the picture's width, and no file is written, so the width
        ' must be strictly greater; the height minimum of 0 cannot be what stops it.
        RunWorker(Fields(ListOf(D, Doc), 14, "True", 16, "144", 17, "0"))
        Assert.False(File.Exists(Path.Combine(D, "pics", "pics_提取的图片_0.png")))
        ' With 143 by 95 both sizes are strictly greater, so the same picture is now saved.
        RunWorker(Fields(ListOf(D, Doc), 14, "True", 16, "143", 17, "95"))
        Assert.True(File.Exists(Path.Combine(D, "pics", "pics_提取的图片_0.png")))
    End Sub

    <Fact>
    Public Sub GreyWinsOverBlackAndWhite()
        ' The first extraction has both grey and black-and-white on; the second has only
        ' black-and-white.
        Using Grey As New Bitmap(New MemoryStream(File.ReadAllBytes(Extract("png", "True", "True")))),
              BW As New Bitmap(New MemoryStream(File.ReadAllBytes(Extract("bmp", "False", "True"))))
            Dim G = Grey.GetPixel(1, 1)
            ' Grey gives equal channels at a middle level, which neither pure black nor pure white
            ' would give.
            Assert.True(G.R = G.G And G.G = G.B And G.R > 20 And G.R < 235)
            Assert.Equal(Imaging.ImageFormat.Bmp.Guid, BW.RawFormat.Guid)
            Dim C = BW.GetPixel(1, 1)
            ' Black-and-white leaves only 0 or 255 in every channel.
            Assert.True(C.R = C.G And C.G = C.B And (C.R = 0 Or C.R = 255))
        End Using
    End Sub

    <Fact>
    Public Sub ContinueModeProcessesEachNamedFileToItsOutputUntilCleared()
        Dim D = NewDir()
        Dim Src = MakeRichDoc(Path.Combine(D, "cont.docx"))
        Dim Out = Path.Combine(D, "out.docx")
        ' Both job settings are cleared before the start, so a stale value cannot look like a
        ' finished job.
        SaveSetting(AppTitle, "Default", "ContinueDo", "")
        SaveSetting(AppTitle, "Default", "ContinueDoOk", "")
        SaveSetting(AppTitle, "Default", "ContinueDoMode", "1")
        ' The list file does not exist, and StartWorker returns at once, so the test can talk to
        ' the worker while it waits in continue mode.
        Using P = StartWorker(Fields(Path.Combine(D, "none.txt"), 4, "2"))
            Try
                ' A job is the source and output paths joined by a tab, written in the main
                ' program's "\" form.
                SaveSetting(AppTitle, "Default", "ContinueDo", Src.Replace("/", "\") & vbTab & Out.Replace("/", "\"))
                Dim Until = Now.AddSeconds(30)
                ' The test polls for up to 30 seconds, in 100 ms steps.
                Do While GetSetting(AppTitle, "Default", "ContinueDoOk", "") <> "ok" And Now < Until
                    Threading.Thread.Sleep(100)
                Loop
                Assert.Equal("ok", GetSetting(AppTitle, "Default", "ContinueDoOk", ""))
                Assert.DoesNotContain("fldSimple", BodyXml(Out))
                Assert.Contains("fldSimple", BodyXml(Src))
            Finally
                ' Mode is cleared in Finally so that the worker leaves its loop even when an
                ' assertion fails; the wait for exit below depends on that.
                SaveSetting(AppTitle, "Default", "ContinueDoMode", "")
            End Try
            Assert.True(P.WaitForExit(30000))
        End Using
        Assert.Equal("ok", GetSetting(AppTitle, "Default", "BackDo", ""))
    End Sub
End Class
