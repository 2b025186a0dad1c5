' Runs as a background batch worker driven by a tab-separated command line. Documents named in a
' list file, or handed over one at a time through registry settings in continue mode, are either
' rendered to picture files (one per image shape) or loaded with Aspose.Words, edited and saved.
' The edits are optional: unlink fields and shape links, insert objects at found text, rewrite
' built-in properties. Progress, the current file and completion go to registry keys through
' SaveSetting. DCDocBackMinitor.exe is started before the loop and killed after it.
' FindTextForAddObject and ExtractImages each handle one document, and the shared Abrt flag lets
' either end the batch.
Imports Aspose.Words
Imports Aspose.Words.Saving
Imports Aspose.Words.Replacing
Imports Aspose.Words.Drawing
Imports Aspose.Words.Fields
Imports Aspose.Words.Properties
Imports System.Text
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Registry application name for every setting this worker reads, and for the BackDo progress
    ''' key it writes.
    ''' </summary>
    Const AppTitle = "DCDocBatDo"
    Private Declare Function ShellExecute Lib "shell32.dll" Alias _
 "ShellExecuteA" ( _
ByVal hwnd As Long, _
ByVal lpOperation As String, _
ByVal lpFile As String, _
ByVal lpParameters As String, _
ByVal lpDirectory As String, _
ByVal nShowCmd As Long) As Long
    Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" _
(ByVal lpszLongPath As String, ByVal lpszShortPath As String, _
ByVal cchBuffer As Integer) As Integer
    ''' <summary>
    ''' Returns the 8.3 short form of Path. GetShortPathName returns 0 on failure, so the result is
    ''' then an empty string.
    ''' </summary>
    Shared Function ShortPath(ByVal Path As String) As String
        Dim iPos As Integer
        Dim sShortened As String
        Dim TPath As String
        Dim i As Integer
        sShortened = ""
        ' Fills a 257-character buffer (indexes 0 to 256) for the API to write into.
        For i = 0 To 256
            sShortened = sShortened + "0"
        Next
        ' The return value is the length written, so Left keeps only that part and Replace strips
        ' any leftover null characters.
        iPos = GetShortPathName(Path, sShortened, Len(sShortened))
        TPath = Replace(Microsoft.VisualBasic.Left(sShortened, iPos), Chr(0), "")
        ShortPath = TPath
    End Function
    ''' <summary>
    ''' Set to True when the user cancels after a failed document or picture save. The main loop
    ''' reads it to end the batch.
    ''' </summary>
    Dim Abrt As Boolean
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim argsarr() As String
        Dim argLine As String
        argLine = Command().Trim
        ' With no arguments the worker only marks BackDo as "ok" and quits, so anything waiting on
        ' that key sees it as finished.
        If argLine = "" Then
            SaveSetting(AppTitle, "Default", "BackDo", "ok")
            Beep()
            Application.Exit()
            End
        End If
        Dim k As Int64
        Dim c As Integer
        Dim AppName As String = "DCDocBackDo"
        Dim OutFile As String
        Dim doc As Document
        Dim IsDocx As Boolean
        Dim frem As FindReplaceOptions
        Dim InsertObjects() As String
        Dim ExtractPictures As Boolean
        Dim FindTexts() As String
        Dim WriteLogs As Boolean
        Dim retrun As Integer
        Dim tmpStr As String
        Dim tmpStr2 As String
        Dim ContinueDoFields() As String
        Dim DpiVal As Integer
        Dim docBuilder As DocumentBuilder
        Dim smw As Integer
        Dim smh As Integer
        Dim ToGray As Boolean
        Dim ToWhiteBlack As Boolean
        Dim KeepExif As Boolean
        Dim ExtraOption As Boolean
        Dim SaveType As String
        Dim swr As StreamReader
        Dim dostr As String
        Dim DoAll As Boolean
        Dim FindInsert As Boolean
        Dim path As String
        Dim InsertMode As Integer
        Dim FindInsertFile As String
        Dim InsertPicture As String
        Dim InsertDocument As String
        Dim PropertyMode As Integer
        Dim DoCount As Long
        Dim pcount As Long
        Dim ContinueMode As Boolean
        Dim drive As String
        Dim epos As Integer
        Dim ExeDir As String
        Dim ExeName As String
        ' ExeDir is the folder of the executable without a trailing separator, and ExeName is its
        ' file name. Both are passed to the monitor process.
        epos = InStrRev(Application.ExecutablePath, IO.Path.DirectorySeparatorChar)
        ExeDir = Microsoft.VisualBasic.Left(Application.ExecutablePath, epos - 1)
        ExeName = Mid(Application.ExecutablePath, epos + 1)
        WriteLogs = False
        Dim DoUnlink As Boolean = False
        IsDocx = False
        OutFile = ""
        doc = Nothing
        docBuilder = Nothing
        frem = New FindReplaceOptions()
        frem.Direction = FindReplaceDirection.Forward
        frem.MatchCase = False
        frem.FindWholeWordsOnly = False

        Dim ProTitle As String
        Dim ProSubject As String
        Dim ProTag As String
        Dim ProClass As String
        Dim ProAuthor As String
        Dim ProCompany As String
        Dim ProManager As String
        Dim ProComment As String
        Dim ProHyperUrl As String
        ' Metadata values are read once per run and used only by property modes 2 and 3.
        ProTitle = GetSetting(AppTitle, "Default", "ProTitle", "")
        ProSubject = GetSetting(AppTitle, "Default", "ProSubject", "")
        ProTag = GetSetting(AppTitle, "Default", "ProTag", "")
        ProClass = GetSetting(AppTitle, "Default", "ProClass", "")
        ProAuthor = GetSetting(AppTitle, "Default", "ProAuthor", "")
        ProCompany = GetSetting(AppTitle, "Default", "ProCompany", "")
        ProManager = GetSetting(AppTitle, "Default", "ProManager", "")
        ProComment = GetSetting(AppTitle, "Default", "ProComment", "")
        ProHyperUrl = GetSetting(AppTitle, "Default", "ProHyperUrl", "")
        Dim delregstr As String
        delregstr = GetSetting(AppTitle, "Default", "RegDelName", "^§\d+[\-\._]\d+([\-\._]\d+)?|^第\d+[讲章节][ \.、]?|^第[一二三四五六七八九十零〇]+[讲章节][ \.、]?|^[一二三四五六七八九十零〇]+[、\.]")

        ' Continue mode is on only when ContinueDoMode is exactly "1". Files then come from the
        ' ContinueDo setting instead of the list file.
        ContinueMode = GetSetting(AppTitle, "Default", "ContinueDoMode", "") = "1"

        drive = Application.ExecutablePath
        ' Same folder as ExeDir. Non-DoAll runs write their output here under the input file name.
        path = Microsoft.VisualBasic.Left(drive, InStrRev(drive, IO.Path.DirectorySeparatorChar) - 1)
        ' Arguments are tab-separated. By position: 0 list file, 1 total count, 2 DoAll, 3
        ' logging, 4 unlink/property mode, 5 find/insert, 6 find/insert file, 7 insert mode, 8
        ' shared insert value, 14 image extraction, 15 to 22 image options.
        Dim args() As String = argLine.Split(vbTab)

        DoCount = args(1)
        DoAll = args(2) = 1
        WriteLogs = args(3) > 0
        ' Field 4 fills both DoUnlink and PropertyMode. Any nonzero mode (1, 2 or 3) converts to
        ' True, so those modes also unlink fields and shape links.
        DoUnlink = args(4)
        PropertyMode = args(4)
        FindInsert = args(5)
        FindInsertFile = args(6)
        argsarr = Nothing
        FindTexts = Nothing
        InsertObjects = Nothing
        InsertMode = args(7)
        ' InsertPicture and InsertDocument both start as field 8, and InsertMode keeps only one
        ' of them. InsertMode is also passed on as the replace type.
        InsertPicture = args(8)
        InsertDocument = args(8)
        If InsertMode = 1 Then
            InsertDocument = ""
        ElseIf InsertMode = 2 Then
            InsertPicture = ""
        End If

        ' Reads the find/insert file once. The same find list is then applied to every document in
        ' the batch.
        If FindInsert = True Then

            swr = New StreamReader(FindInsertFile, Encoding.UTF8)
            dostr = swr.ReadToEnd()
            swr.Close()
            swr.Dispose()
            ' The letter v separates the find list from the object list, so neither list may
            ' contain it. Each list is split on CR only. With InsertMode 0, the object list must have
            ' at least as many entries as the find list.
            argsarr = dostr.Split("v")
            FindTexts = argsarr(0).Split(vbCr)
            InsertObjects = argsarr(1).Split(vbCr)
            ' c is the last index of the find list and bounds the per-document insert loop.
            c = UBound(FindTexts)
        End If

        ' This handler stays active for the rest of the procedure, so most failures below fall
        ' through to the next statement.
        On Error Resume Next
        Dim sr As New StreamReader(args(0))

        If ContinueMode = True Then
            ' Continue mode has no known total, so this large number is the denominator shown in
            ' the k/DoCount progress text.
            DoCount = 999999999
        End If
        tmpStr2 = ""
        ExtractPictures = args(14)
        SaveType = args(15)
        smw = args(16)
        smh = args(17)
        DpiVal = args(18)
        ToGray = args(19)
        ToWhiteBlack = args(20)
        KeepExif = args(21)
        ExtraOption = args(22)
        Dim BaseDir As String
        ' Root folder for extracted pictures; it defaults to the executable folder.
        BaseDir = GetSetting(AppTitle, "Default", "LDir", path)
        Dim ProcessStart As System.Diagnostics.Process = New System.Diagnostics.Process

        ProcessStart.StartInfo.FileName = "DCDocBackMinitor.exe"
        ProcessStart.StartInfo.Arguments = ExeName & vbTab & ExeDir

        ' The monitor is given the executable name and folder as tab-separated arguments and runs
        ' in the short path of the BackHandle subfolder.
        ProcessStart.StartInfo.WorkingDirectory = ShortPath(ExeDir & "\BackHandle")

        ProcessStart.Start()

        ' One candidate file per pass. The loop ends at the end of the list, on Abrt, or when
        ' continue mode is switched off.
        While 1

            k = k + 1
            ' Progress key, for example "3/10" on the third pass of a ten-file batch. It is
            ' written before the file is checked, so skipped lines also advance the count.
            SaveSetting(AppTitle, "Default", "BackDo", k & "/" & DoCount)
            If ContinueMode = True Then
                ' Waits until ContinueDo names an existing file that differs from the last one
                ' processed, so the same path sent twice in a row runs once. It stops waiting, with
                ' no file to process, when ContinueDoMode is cleared.
                While 1
                    ' The default value holds a tab, so the split always yields two fields, and
                    ' ContinueDoFields(1) exists even when the ContinueDo key has not been
                    ' written yet.
                    tmpStr = GetSetting(AppTitle, "Default", "ContinueDo", "" & vbTab & "")
                    ContinueDoFields = tmpStr.Split(vbTab)
                    tmpStr = ContinueDoFields(0)
                    If (Dir(tmpStr) <> "" And tmpStr <> tmpStr2) Then
                        tmpStr2 = tmpStr
                        Exit While
                    End If
                    If GetSetting(AppTitle, "Default", "ContinueDoMode", "") = "" Then
                        tmpStr = ""
                        Exit While
                    End If
                    Application.DoEvents()
                End While

                ' In continue mode the output path is the second field of ContinueDo. The DoAll
                ' rule below is not used then.
                OutFile = ContinueDoFields(1)
            Else
                tmpStr = sr.ReadLine()

            End If

            ' Skips empty lines, a lone CR, paths of four characters or fewer and paths that do
            ' not exist. After the continue-mode wait is ended by a mode change, tmpStr is empty,
            ' so control reaches nx, which exits the loop.
            If tmpStr <> "" And tmpStr <> vbCr And Dir(tmpStr) <> "" And Len(tmpStr) > 4 Then

                ' Records the file being worked on under the DCDocBackDo key. It is cleared after
                ' the loop.
                SaveSetting(AppName, "Default", AppName, tmpStr)

                If ContinueMode = True Then
                    ' Clearing ContinueDoOk marks this file as in progress. It is set to "ok"
                    ' again at nx once the file is done.
                    SaveSetting(AppTitle, "Default", "ContinueDoOk", "")
                End If
                If ExtractPictures = True Then
                    ' ExtractImages loads its own copy of the file, so no document is built or
                    ' saved in this branch.
                    ExtractImages(tmpStr, BaseDir, SaveType, k & "/" & DoCount, smw, smh, DpiVal, ToGray, ToWhiteBlack, KeepExif)
                    If Abrt = True Then
                        Exit While
                    End If
                    ' A cancelled picture save ends the batch. Otherwise image extraction skips
                    ' saving and the continue-mode handshake and goes straight to the end-of-list
                    ' check.
                    GoTo rp
                Else

                    ' Executing an On Error statement clears Err, so a document that fails to load is
                    ' skipped instead of the previous one being saved under this file's name.
                    On Error Resume Next
                    doc = New Document(tmpStr)
                    If Err.Number <> 0 Then
                        GoTo nx
                    End If
                    pcount = doc.PageCount
                    docBuilder = New DocumentBuilder(doc)
                    Dim slen As Integer

                    slen = InStrRev(tmpStr, "\")
                    Dim npath As String
                    Dim fname As String
                    Dim fext As String
                    Dim fd As String
                    ' For "D:\in\a.b.docx", npath is "D:\in\", fname is "a.b.docx", fext is
                    ' ".docx", fd is "a.b" and ext is "docx". The last dot decides the extension.
                    npath = Microsoft.VisualBasic.Left(tmpStr, slen)
                    fname = Mid(tmpStr, slen + 1)
                    slen = InStrRev(fname, ".")
                    fext = Mid(fname, slen)
                    fd = Microsoft.VisualBasic.Left(fname, slen - 1)

                    If ContinueMode = False Then
                        If DoAll = True Then
                            ' DoAll overwrites the source file in place.
                            OutFile = tmpStr
                        Else

                            OutFile = path & "\" & fname
                        End If
                    End If

                    Dim ext As String
                    ext = Mid(fname, slen + 1).ToLower
                    ' docx, docm and dotm inputs are saved in Docx format and every other
                    ' extension in Doc format. The file name is kept, so "x.dotm" is written as
                    ' Docx content under that same name.
                    IsDocx = ext = "docx" Or ext = "docm" Or ext = "dotm"

                    If DoUnlink = True Then
                        Dim field As Field
                        ' Removes protection first so the unlink calls can change the content.
                        doc.Unprotect()
                        ' UnlinkFields replaces fields with their last results. The loop then
                        ' unlinks any field still in the range.
                        doc.UnlinkFields()
                        For Each field In doc.Range.Fields
                            field.Unlink()
                            Application.DoEvents()
                        Next
                        Dim shapeSource As Shape

                        ' Clears the hyperlink of every shape and of every shape nested inside it,
                        ' in the body and in headers alike, since the search is deep.
                        For Each shapeSource In doc.GetChildNodes(NodeType.Shape, True)
                            shapeSource.HRef = ""
                            Dim pShape As Shape
                            For Each pShape In shapeSource.GetChildNodes(NodeType.Shape, True)
                                pShape.HRef = ""
                            Next
                            Application.DoEvents()
                        Next
                    End If

                    If FindInsert = True Then
                        Dim ii As Integer
                        ' Mode 0 pairs the find and object lists by index. Mode 1 inserts the
                        ' shared picture at every find text, and any other mode inserts the shared
                        ' document. The same doc and builder are passed in, and the document is
                        ' saved once after all inserts.
                        For ii = 0 To c
                            If InsertMode = 0 Then
                                Call FindTextForAddObject(FindTexts(ii), InsertObjects(ii), tmpStr, , doc, docBuilder, InsertMode)
                            ElseIf InsertMode = 1 Then
                                Call FindTextForAddObject(FindTexts(ii), InsertPicture, tmpStr, , doc, docBuilder, InsertMode)
                            Else
                                Call FindTextForAddObject(FindTexts(ii), InsertDocument, tmpStr, , doc, docBuilder, InsertMode)
                            End If
                        Next

                    End If

                    If PropertyMode = 1 Then
                        ' Mode 1 clears the built-in collection and then blanks each named
                        ' property. Each later On Error line clears Err, so a property that cannot
                        ' be set does not stop the rest.
                        doc.BuiltInDocumentProperties.Clear()

                        On Error Resume Next
                        doc.BuiltInDocumentProperties.ContentStatus = ""
                        doc.BuiltInDocumentProperties.Title = ""
                        doc.BuiltInDocumentProperties.Subject = ""
                        doc.BuiltInDocumentProperties.Company = ""
                        doc.BuiltInDocumentProperties.Author = ""
                        doc.BuiltInDocumentProperties.Category = ""
                        doc.BuiltInDocumentProperties.Keywords = ""
                        doc.BuiltInDocumentProperties.Comments = ""
                        On Error Resume Next
                        doc.BuiltInDocumentProperties.LastSavedBy = ""
                        doc.BuiltInDocumentProperties.Manager = ""
                        On Error Resume Next
                        doc.BuiltInDocumentProperties.NameOfApplication = ""
                        On Error Resume Next
                        doc.BuiltInDocumentProperties.Security = DocumentSecurity.None
                        On Error Resume Next
                        doc.BuiltInDocumentProperties.Template = ""
                        On Error Resume Next
                        doc.BuiltInDocumentProperties.ContentType = ""
                    ElseIf PropertyMode = 2 Or PropertyMode = 3 Then
                        ' Mode 3 takes the title from the file name up to its last dot, so
                        ' "C:\x\Report.v2.doc" gives the title "Report.v2". Mode 2 uses ProTitle.
                        If PropertyMode = 3 Then
                            slen = InStrRev(tmpStr, "\")
                            Dim newtitle As String
                            newtitle = Mid(tmpStr, slen + 1)
                            slen = InStrRev(newtitle, ".")
                            newtitle = Microsoft.VisualBasic.Left(newtitle, slen - 1)
                            doc.BuiltInDocumentProperties.Title = newtitle
                        Else
                            doc.BuiltInDocumentProperties.Title = ProTitle
                        End If
                        doc.BuiltInDocumentProperties.Subject = ProSubject
                        doc.BuiltInDocumentProperties.Company = ProCompany
                        doc.BuiltInDocumentProperties.Author = ProAuthor
                        doc.BuiltInDocumentProperties.Category = ProClass
                        doc.BuiltInDocumentProperties.Keywords = ProTag
                        doc.BuiltInDocumentProperties.Comments = ProComment
                        doc.BuiltInDocumentProperties.Manager = ProManager

                    End If


                    ' Each pass runs On Error Resume Next again, which clears Err, so a retry is
                    ' judged only on its own save.
                    Do
                        If IsDocx Then
                            On Error Resume Next
                            docBuilder.Document.Save(OutFile, SaveFormat.Docx)
                        Else
                            On Error Resume Next
                            docBuilder.Document.Save(OutFile, SaveFormat.Doc)
                        End If
                        If Err.Number <> 0 Then
                            ' OkCancel (1) Or YesNo (4) equals 5, which is the RetryCancel style,
                            ' so the box shows Retry and Cancel with a critical icon. The message
                            ' names the drive letter of the executable path.
                            retrun = MsgBox(Microsoft.VisualBasic.Left(drive, 1) + "盘空间不足，请释放空间之后才能继续保存！", _
                               MsgBoxStyle.Critical _
                               Or MsgBoxStyle.OkCancel _
                               Or MsgBoxStyle.YesNo, "消息")

                            ' Retry saves again. Cancel sets Abrt and leaves the main loop, which
                            ' still runs the cleanup after it.
                            If retrun = vbRetry Then
                                Continue Do
                            Else
                                Abrt = True
                                Exit While
                            End If
                        Else
                            Exit Do
                        End If
                    Loop

                End If
            End If
' Reached after a save, a skipped path or a document that failed to load. DoEvents keeps the
' form's message queue moving between files.
nx:
            Application.DoEvents()
            If ContinueMode = True Then
                ' Continue mode ends when another writer clears ContinueDoMode. Otherwise
                ' ContinueDoOk "ok" reports this file as done, and the loop waits for the next
                ' path without checking the list file.
                If GetSetting(AppTitle, "Default", "ContinueDoMode", "") = "" Then
                    Exit While
                End If
                SaveSetting(AppTitle, "Default", "ContinueDoOk", "ok")
                Continue While
            End If
rp:
            ' In list mode, the last line read stops the batch after it is processed.
            If sr.EndOfStream Then
                Exit While
            End If

        End While

        On Error Resume Next
        sr.Close()
        On Error Resume Next
        sr.Dispose()
        ' BackDo "ok" reports the batch as finished. The current-file key is cleared.
        SaveSetting(AppTitle, "Default", "BackDo", "ok")
        SaveSetting(AppName, "Default", AppName, "")
        ProcessStart.Kill()

        ' Also kills any other process named DCDocBackMinitor, not only the one started above.
        Dim Pros() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("DCDocBackMinitor")
        For Each p As Process In Pros
            p.Kill()
        Next


        End

    End Sub

    ''' <summary>
    ''' 查找文本并插入指定的对象
    ''' </summary>
    Private Sub FindTextForAddObject(ByVal FinderText As String, ByVal NewHyperLink As String, Optional ByVal sFile As String = "", Optional ByVal OutFile As String = "", Optional ByRef Doc As Document = Nothing, Optional ByRef Builder As DocumentBuilder = Nothing, Optional ByVal ReplaceType As Integer = 0)
        ' Loads sFile only when no document is passed in. The builder is passed ByRef, so the new
        ' one reaches the caller.
        If Doc Is Nothing Then
            ' Load a document.
            Doc = New Document(sFile)

            Builder = New DocumentBuilder(Doc)

        End If
        Dim options As FindReplaceOptions = New FindReplaceOptions()
        ' Create an instance of our replacing handler class.
        options.ReplacingCallback = New FindAndInsertHyperlink(FinderText, NewHyperLink, ReplaceType)
        Doc.Range.Replace(FinderText, "", options)
        ' The main loop passes no OutFile, so the document is saved later by the caller's own save
        ' loop.
        If OutFile <> "" Then

            Doc.Save(OutFile)
        End If


    End Sub
    ''' <param name="sFile">需处理的文件</param>
    ''' <param name="SaveType">保存类型 gif,png,jpeg,tiff等等</param>
    ''' <param name="Tips">处理显示</param>
    ''' <param name="DPI">分辩率</param>
    ''' <param name="ToGray">100%灰度</param>
    ''' <param name="ToWhiteBlack">100%的黑白</param>
    ''' <param name="KeepExif">保留图片头信息</param>
    Private Function ExtractImages(ByVal sFile As String, ByVal Path As String, ByVal SaveType As String, ByVal Tips As String, Optional ByVal SMW As Long = 0, Optional ByVal SMH As Long = 0, _
                                        Optional ByVal DPI As Integer = 72, Optional ByVal ToGray As Boolean = False, Optional ByVal ToWhiteBlack As Boolean = False, Optional ByVal KeepExif As Boolean = False) As Long


        ' Открыть документ.
        Dim extractDocument As Document = New Document(sFile)
        Dim ff As String
        Dim Fm As String

        Dim wnum As Double
        Dim i As Long
        Dim NeedSave As Boolean
        Dim sfname As String
        Dim alNum As Long
        Dim slen As Integer
        Dim cNum As Long
        Dim retrun As MsgBoxResult
        ' Перечислить все объекты Shape в документе.
        Dim shapes As NodeCollection = extractDocument.GetChildNodes(NodeType.Shape, True)
        i = 0
        ' alNum counts all shapes and is the denominator of the progress text.
        alNum = shapes.Count
        sfname = ""
        slen = InStrRev(sFile, "\")
        sfname = Mid(sFile, slen + 1)
        slen = InStrRev(sfname, ".")
        ' The name up to the last dot names both the output subfolder and the pictures.
        ' "D:\in\a.docx" with Path "E:\out" writes into "E:\out\a\".
        sfname = Microsoft.VisualBasic.Left(sfname, slen - 1)
        On Error Resume Next
        System.IO.Directory.CreateDirectory(Path & "\" & sfname & "\")
        For Each shape As Shape In shapes
            If shape.HasImage Then
                ' A point is 1/72 inch, so at 72 dpi the pixel count equals the size in points. A
                ' 150 pt wide shape gives wnum 150.
                wnum = ConvertUtil.PointToPixel(shape.Width, 72)
                Dim hnum As Double
                hnum = ConvertUtil.PointToPixel(shape.Height, 72)

                ' Рендерим объект Shape в изображение.
                Dim shapeRenderer As Rendering.ShapeRenderer
                shapeRenderer = shape.GetShapeRenderer()

                Dim imageOptions As Saving.ImageSaveOptions
                ' Any SaveType other than tiff, jpeg, png or gif produces bmp.
                If SaveType = "tiff" Then
                    imageOptions = New ImageSaveOptions(SaveFormat.Tiff)
                    ff = "tiff"
                ElseIf SaveType = "jpeg" Then
                    imageOptions = New ImageSaveOptions(SaveFormat.Jpeg)
                    ff = "jpeg"
                ElseIf SaveType = "png" Then
                    imageOptions = New ImageSaveOptions(SaveFormat.Png)
                    ff = "png"

                ElseIf SaveType = "gif" Then
                    imageOptions = New ImageSaveOptions(SaveFormat.Gif)
                    ff = "gif"
                Else
                    imageOptions = New ImageSaveOptions(SaveFormat.Bmp)
                    ff = "bmp"
                End If
                ' Grayscale wins when both color options are set.
                If ToGray = True Then
                    imageOptions.ImageColorMode = ImageColorMode.Grayscale
                ElseIf ToWhiteBlack = True Then
                    imageOptions.ImageColorMode = ImageColorMode.BlackAndWhite

                End If

                ' DPI 0 leaves the library's default resolution.
                If DPI <> 0 Then
                    imageOptions.HorizontalResolution = DPI
                    imageOptions.VerticalResolution = DPI

                End If

                ' Both sides must be strictly larger. With SMW and SMH both 100, a 150 by 80 shape
                ' is skipped, and a 100 by 200 shape is skipped too.
                If wnum > SMW And hnum > SMH Then
                    NeedSave = True
                Else
                    NeedSave = False
                End If
                ' cNum counts image shapes, saved or not. i counts only saved pictures, so the
                ' file numbers run from 0 with no gaps.
                cNum = cNum + 1
                If NeedSave = True Then
                    Fm = String.Format(sfname & "_提取的图片_{0}." & ff, i)
Sv:
                    ' Jumping back here runs On Error Resume Next again and clears Err, so Retry
                    ' judges the new save attempt alone.
                    On Error Resume Next
                    shapeRenderer.Save(Path & "\" & sfname & "\" & Fm, imageOptions)
                    If Err.Number <> 0 Then
                        ' The flags combine to RetryCancel (1 Or 4 = 5), which is why only vbRetry
                        ' is tested. The message names the drive letter of Path.
                        retrun = MsgBox(Microsoft.VisualBasic.Left(Path, 1) + "盘空间不足，请释放空间之后才能继续保存提取的图片！", _
                                           MsgBoxStyle.Critical _
                                           Or MsgBoxStyle.OkCancel _
                                           Or MsgBoxStyle.YesNo, "消息")

                        If retrun = vbRetry Then
                            GoTo Sv
                        Else
                            Abrt = True
                            Exit For
                        End If
                    End If
                    i = i + 1

                End If

            End If
            ' Written once for every shape, image or not, and followed by the main loop's
            ' k/DoCount text.
            SaveSetting(AppTitle, "Default", "BackDo", "文档图片提取中..." & cNum & "/" & alNum & "；" & Tips)
            Application.DoEvents()
        Next

    End Function
End Class
