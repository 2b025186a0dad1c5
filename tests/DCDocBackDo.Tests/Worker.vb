Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' Starts the worker as the main program does, and makes and reads the documents it works on.
''' </summary>
Module Worker
    Public Const AppTitle = "DCDocBatDo"
    Public ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(Worker).Assembly.Location)

    ''' <summary>
    ''' The 23 fields of a plain run over ListFile; Changes sets fields by index.
    ''' </summary>
    Function Fields(ByVal ListFile As String, ByVal ParamArray Changes() As Object) As String()
        Dim F() As String = {ListFile, "1", "0", "0", "0", "False", "", "0", "", "0", "0", "0", "0", "0", "False", "png", "0", "0", "0", "False", "False", "False", "False"}
        For i = 0 To Changes.Length - 1 Step 2
            F(Changes(i)) = Changes(i + 1)
        Next
        Return F
    End Function

    Function StartWorker(ByVal F() As String) As Process
        Dim Info As New ProcessStartInfo("mono", Chr(34) & ExeDir & "/DCDocBackDo.exe" & Chr(34) & If(F Is Nothing, "", " " & Chr(34) & Join(F, vbTab) & Chr(34))) With {.UseShellExecute = False}
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(Info)
    End Function

    ''' <summary>
    ''' Runs the worker to its end and returns the BackDo setting it left.
    ''' </summary>
    Function RunWorker(ByVal F() As String) As String
        SaveSetting(AppTitle, "Default", "BackDo", "")
        Using P As Process = StartWorker(F)
            If Not P.WaitForExit(60000) Then P.Kill() : Throw New TimeoutException("worker")
        End Using
        Return GetSetting(AppTitle, "Default", "BackDo", "")
    End Function

    Function NewDir() As String
        Dim D As String = Path.Combine(Path.GetTempPath(), "wk" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(D)
        Return D
    End Function

    ''' <summary>
    ''' A list file whose paths use "\" as the main program writes them.
    ''' </summary>
    Function ListOf(ByVal Dir As String, ByVal ParamArray Docs() As String) As String
        Dim L As String = Path.Combine(Dir, "list.txt")
        File.WriteAllText(L, Join(Docs.Select(Function(d) d.Replace("/", "\")).ToArray(), vbCrLf))
        Return L
    End Function

    ''' <summary>
    ''' A document with one paragraph a text, protection on, and a title.
    ''' </summary>
    Function MakeDoc(ByVal DocPath As String, ByVal ParamArray Texts() As String) As String
        Using D = WordprocessingDocument.Create(DocPath, WordprocessingDocumentType.Document)
            Dim Main = D.AddMainDocumentPart()
            Main.Document = New W.Document(New W.Body(Texts.Select(Function(t) New W.Paragraph(New W.Run(New W.Text(t) With {.Space = SpaceProcessingModeValues.Preserve}))).ToArray()))
            Dim Sp = Main.AddNewPart(Of DocumentSettingsPart)()
            Sp.Settings = New W.Settings(New W.DocumentProtection() With {.Edit = W.DocumentProtectionValues.ReadOnly, .Enforcement = True})
            D.PackageProperties.Title = "old title"
        End Using
        Return DocPath
    End Function

    ''' <summary>
    ''' A protected document with a DATE field showing "field result" and a picture linked to a web address.
    ''' </summary>
    Function MakeRichDoc(ByVal DocPath As String) As String
        MakeDoc(DocPath, "before")
        Using D = WordprocessingDocument.Open(DocPath, True)
            Dim Main = D.MainDocumentPart
            Dim Img = Main.AddImagePart(ImagePartType.Png, "rIdP")
            Using Fs = File.OpenRead(MakePng(DocPath & ".png"))
                Img.FeedData(Fs)
            End Using
            Main.AddHyperlinkRelationship(New Uri("http://example.com/pic"), True, "rIdL")
            Main.Document.Body.Append(New W.Paragraph("<w:p xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:fldSimple w:instr=""DATE""><w:r><w:t>field result</w:t></w:r></w:fldSimple></w:p>"))
            Main.Document.Body.Append(New W.Paragraph(New W.Run(New W.Drawing(PicXml))))
        End Using
        Return DocPath
    End Function

    Const PicXml = "<w:drawing xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main"" xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" xmlns:pic=""http://schemas.openxmlformats.org/drawingml/2006/picture"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"">" &
        "<wp:inline><wp:extent cx=""1828800"" cy=""1219200""/><wp:docPr id=""1"" name=""P""><a:hlinkClick r:id=""rIdL""/></wp:docPr><a:graphic><a:graphicData uri=""http://schemas.openxmlformats.org/drawingml/2006/picture"">" &
        "<pic:pic><pic:nvPicPr><pic:cNvPr id=""1"" name=""P""/><pic:cNvPicPr/></pic:nvPicPr><pic:blipFill><a:blip r:embed=""rIdP""/></pic:blipFill><pic:spPr/></pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>"

    ''' <summary>
    ''' A 12 by 8 picture, red on the left half and blue on the right.
    ''' </summary>
    Function MakePng(ByVal PngPath As String) As String
        Using B As New Bitmap(12, 8)
            For X = 0 To 11
                For Y = 0 To 7
                    B.SetPixel(X, Y, If(X < 6, Color.Red, Color.Blue))
                Next
            Next
            B.Save(PngPath, Imaging.ImageFormat.Png)
        End Using
        Return PngPath
    End Function

    Function BodyXml(ByVal DocPath As String) As String
        Using D = WordprocessingDocument.Open(DocPath, False)
            Return D.MainDocumentPart.Document.Body.OuterXml
        End Using
    End Function

    Function Title(ByVal DocPath As String) As String
        Using D = WordprocessingDocument.Open(DocPath, False)
            Return D.PackageProperties.Title
        End Using
    End Function
End Module
