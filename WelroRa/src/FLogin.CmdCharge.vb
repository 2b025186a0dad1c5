Imports System.Security
Imports System.Text.RegularExpressions
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports ThoughtWorks.QRCode.Codec

Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks a payment screenshot by text recognition and, if it passes, starts the charge. One
    ''' round recognizes the chosen image, requires keywords from one of two lists held in
    ''' BCmdCharge.Tag, reads an amount, and checks the file's age, a date in the text and a long
    ''' digit run. A pass sets passFlag to 1. Failed rounds repeat on the same image, up to 10
    ''' times, before the buttons are restored.
    ''' </summary>
    Private Sub BCmdCharge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BCmdCharge.Click
        Dim sumChargeCash As Double
        Dim strText As String = ""
        Dim strTextOrg As String
        Dim passFlag As Integer
        Dim ocrRecognizer As ByteScout.TextRecognition.TextRecognizer
        Dim Provider_Name As Object
        Dim ForDate As Date
        ' Ends with a separator because it is handed to the recognizer as its language data
        ' folder.
        Dim AppPathOCR As String = AppPath + "\OCRData\"

        '20191225
        While Dir(AppPath & "\OCRData\chi-sim.traineddata", FileAttribute.Normal) = "" Or Dir(AppPath & "\ByteScout.TextRecognition.dll", FileAttribute.Normal) = ""
            Dim resDialogResult As MsgBoxResult = MsgBox("本机缺失4个资源文件，请先下载之后再行自助充值功能！" & vbCrLf & _
                                                         "要立即下载吗？" & vbCrLf & _
                                                         "是——从服务器1快速下载(人工将资源包保存到本程序安装目录下，下载完毕之后，人工右键之，选择解压到当前文件夹下即可。如果报告下载链接失效，或者未启动自动下载，请人工单击浏览器地址栏，然后回车，即可启动下载。)" & vbCrLf & _
                                                         "否——从服务器2普通下载(慢速，非永久)", vbCritical + vbYesNoCancel + vbQuestion, "消息")
            Dim resDLLink As String = "http://download.example/ocr/YCOCR.rar"
            If resDialogResult = vbCancel Then
                Exit Sub
            ElseIf resDialogResult = vbYes Then
                ' Passing the link to explorer lets the default browser start the archive
                ' download.
                Shell("explorer.exe " & resDLLink, 1)

                ' Taken before the dialog, so the time the user keeps it open counts toward the
                ' 30-second wait below.
                Dim time_After As Date = Now
                MsgBox("资源文件即将下载，如果报告下载链接失效，或者未启动自动下载，请人工单击浏览器地址栏，然后回车，即可启动下载。" & vbCrLf & _
                       "建议下载完毕之后再行单击【确定】以继续！", vbInformation + vbOKOnly, "消息")

                Dim timesleep As Integer
                timesleep = DateDiff(DateInterval.Second, time_After, Now)
                ' Sleeps for whatever is left of 30 seconds. If the dialog closed after 12 seconds
                ' it sleeps 18, and after 40 seconds it does not sleep at all.
                timesleep = 30 - timesleep
                If timesleep > 0 Then
                    System.Threading.Thread.Sleep(timesleep * 1000)
                End If

                Dim filesize As Double
                Dim beginTime As Date = Now
                ' Leaves early only when the archive exists and has zero size. FileLen raises on a
                ' missing file and the Catch keeps looping, so in every other case the loop spins
                ' until 60 seconds have passed.
                While True
                    Try
                        filesize = FileLen(AppPath & "\YCOCR.rar") / 1024
                        If filesize = 0 Then
                            Exit While
                        End If
                        If DateDiff(DateInterval.Second, beginTime, Now()) > 60 Then
                            Exit While
                        End If

                        My.Application.DoEvents()
                    Catch ex As Exception
                        If DateDiff(DateInterval.Second, beginTime, Now()) > 60 Then
                            Exit While
                        End If
                    End Try
                End While

                If Dir(AppPath & "\YCOCR.rar", FileAttribute.Normal) <> "" Then
                    ' Converts the size to megabytes. The archive is accepted only between 26 and
                    ' 30 MB, so 27.4 passes and 31 fails.
                    filesize = FileLen(AppPath & "\YCOCR.rar") / 1024 / 1024
                    If Math.Abs(filesize - 28) <= 2 Then
                        ' The /select switch opens the folder with the archive highlighted, so the
                        ' user can extract it.
                        Shell("explorer.exe /select, " & AppPath & "\YCOCR.rar", 1)
                        MsgBox("请右键选中的资源包，并选择解压到当前文件下，以完成资源文件的支持完备！成功解压完毕之后，再行单击【确定】以继续！", vbInformation + vbOKOnly, "消息")

                        ' Gives the extraction five seconds before the two required files are
                        ' checked.
                        System.Threading.Thread.Sleep(5000)

                        ' Continue While returns to the outer loop's test. That test still finds a
                        ' file missing, so the first dialog appears again.
                        If Dir(AppPath & "\OCRData\chi-sim.traineddata", FileAttribute.Normal) = "" Or Dir(AppPath & "\ByteScout.TextRecognition.dll", FileAttribute.Normal) = "" Then
                            Continue While
                        End If
                        MsgBox("资源文件下载准备完毕，以后本机可正常使用了！", vbInformation + vbOKOnly, "消息")
                        Exit While
                    Else
                        ' Retry returns to the outer loop, and any other answer ends the click.
                        resDialogResult = MsgBox("资源文件下载失败，功能不可使用，要重试吗？", vbCritical + vbRetryCancel, "消息")
                        If resDialogResult <> vbRetry Then
                            Exit Sub
                        End If
                    End If
                Else
                    ' Reached when the archive is not found at all after the wait.
                    resDialogResult = MsgBox("资源文件下载失败，功能不可使用，要重试吗？", vbCritical + vbRetryCancel, "消息")
                    If resDialogResult <> vbRetry Then
                        Exit Sub
                    End If
                End If

            ElseIf resDialogResult = vbNo Then
                ' Each download is followed by a wait that lasts while DLInfo.txt exists. The wait
                ' is capped at 1200 seconds for the DLL and the language data, and at 200 seconds
                ' for the tlb and xml files, so the four files are fetched one at a time.
                Dim bV As Boolean = Form1.FileDonwloadParams("http://download.example/downs/ByteScout.TextRecognition.dll" + "|" + AppPath + "\ByteScout.TextRecognition.dll", Text + "-资源文件下载", False, False, False, -1)
                Dim last_Time As Date = Now
                While Dir(AppPath & "\DLInfo.txt", 0) <> ""
                    My.Application.DoEvents()
                    If DateDiff(DateInterval.Second, last_Time, Now()) > 1200 Then
                        Exit While
                    End If
                End While

                bV = Form1.FileDonwloadParams("http://download.example/downs/ByteScout.TextRecognition.tlb" + "|" + AppPath + "\ByteScout.TextRecognition.tlb", Text + "-资源文件下载", False, False, False, -1)
                last_Time = Now
                While Dir(AppPath & "\DLInfo.txt", 0) <> ""
                    My.Application.DoEvents()
                    If DateDiff(DateInterval.Second, last_Time, Now()) > 200 Then
                        Exit While
                    End If
                End While

                bV = Form1.FileDonwloadParams("http://download.example/downs/ByteScout.TextRecognition.xml" + "|" + AppPath + "\ByteScout.TextRecognition.xml", Text + "-资源文件下载", False, False, False, -1)
                last_Time = Now
                While Dir(AppPath & "\DLInfo.txt", 0) <> ""
                    My.Application.DoEvents()
                    If DateDiff(DateInterval.Second, last_Time, Now()) > 200 Then
                        Exit While
                    End If
                End While

                Try
                    ' The folder must exist before the language data is written into it. A failure
                    ' to create it is ignored.
                    System.IO.Directory.CreateDirectory(AppPath + "\OCRData")
                Catch ex As Exception

                End Try

                bV = Form1.FileDonwloadParams("http://download.example/downs/chi-sim.traineddata" + "|" + AppPath + "\OCRData\chi-sim.traineddatab", Text + "-资源文件下载", False, False, False, -1)
                last_Time = Now
                While Dir(AppPath & "\DLInfo.txt", 0) <> ""
                    My.Application.DoEvents()
                    If DateDiff(DateInterval.Second, last_Time, Now()) > 1200 Then
                        Exit While
                    End If
                End While
                ' Unlike the Yes branch, this branch leaves the loop without checking the two
                ' files again.
                Exit While
            Else
                ' Covers any answer other than Yes, No or Cancel.
                Beep()
                Exit Sub
            End If
        End While

        FO.ShowDialog()

        Dim iii As Integer = 0
        ' Goes on only when FO.FileName is non-empty and names an existing file.
        If FO.FileName <> "" And Dir(FO.FileName, FileAttribute.Normal) <> "" Then
            Dim strOCRImagePath As String = FO.FileName
            Dim srcBitmap As New System.Drawing.Bitmap(strOCRImagePath)
            ' Keeps the top half of the image. For an image 1083 pixels high, Height / 2 is 541.5,
            ' which the conversion to Integer rounds to the even value 542. Tmp.jpg stores that
            ' half, but recognition below still loads the full original file.
            Dim rec As New Rectangle(0, 0, srcBitmap.Width, srcBitmap.Height / 2)
            Dim b As New Bitmap(rec.Width, rec.Height)
            Dim g As Graphics = System.Drawing.Graphics.FromImage(b)
            ' Hides BCmdCharge and disables BCharge while the check runs. The failure branch at
            ' the end shows and enables them again.
            BCmdCharge.Visible = False
            LState.Text = "状态：自助充值激活校验中..."
            BCharge.Enabled = False
            Threading.Thread.Sleep(200)
            My.Application.DoEvents()
            ' Source and destination use the same rectangle, so the top half is copied pixel for
            ' pixel into b.
            g.DrawImage(srcBitmap, rec, rec, System.Drawing.GraphicsUnit.Pixel)
            g.Save()
            g.Dispose()
            g = Nothing
            b.Save(AppPath & "\Tmp.jpg")
            b.Dispose()
            b = Nothing

            Dim numsss As Integer = 0
' retrytext starts a new round and resets the attempt count. The again label below starts another
' recognition attempt within the same round.
retrytext:
            numsss = 0 '20191231

again:
            numsss += 1
            ' A new recognizer is created for each attempt and disposed at End Using.
            Using bcr As New ByteScout.TextRecognition.TextRecognizer("demo", "demo")
                Try
                    bcr.LoadDocument(strOCRImagePath)
                    bcr.OCRLanguageDataFolder = AppPathOCR
                    bcr.OCRLanguage = "chi-sim"
                    ocrRecognizer = bcr

                    strText = bcr.GetText(0, -1)
                    Dim pp As Long = 0
                    ' Removes doubled line breaks until the length stops changing, then single
                    ' ones below. With spaces, quotes and & also stripped, keywords and numbers
                    ' are matched against one unbroken string.
                    Do
                        pp = Len(strText)
                        strText = Replace(strText, vbCrLf & vbCrLf, "")
                    Loop While pp <> Len(strText)
                    ' Fixed marker strings added by the library are removed so they cannot feed
                    ' the keyword and number matching.
                    strText = Replace(strText, "Produced with ByteScout Text Recognition SDK v1.8.0.242 [TRIAL]", "")
                    strText = Replace(strText, vbCrLf, "")
                    strText = Replace(strText, "&", "")
                    strText = Replace(strText, "*DEMO*", "")
                    strText = Replace(strText, Chr(34), "")
                    strText = Replace(strText, Chr(32), "")
                Catch ex As Exception
                End Try
                ' English recognition runs only when the Chinese pass left no text.
                If strText = "" Then
                    Try
                        bcr.OCRLanguage = "eng"
                        strText = bcr.GetText(0, -1)
                        Dim pp As Long = 0
                        Do
                            pp = Len(strText)
                            strText = Replace(strText, vbCrLf & vbCrLf, "")
                        Loop While pp <> Len(strText)
                        strText = Replace(strText, "Produced with ByteScout Text Recognition SDK v1.8.0.242 [TRIAL]", "")
                        strText = Replace(strText, vbCrLf, "")
                        strText = Replace(strText, "&", "")
                        strText = Replace(strText, "*DEMO*", "")
                        strText = Replace(strText, Chr(34), "")
                        strText = Replace(strText, Chr(32), "")
                    Catch ex As Exception
                    End Try
                End If
            End Using

            If Trim(strText) = "" Then
                LState.Text = "状态：非法扫码支付成功截图！人工自助充值失败！请联系下面标示的技术支持人工协助。"
                Threading.Thread.Sleep(1000)
                My.Application.DoEvents()
            Else
                Dim FO_FILEDATETIME = FileDateTime(FO.FileName)
                Dim hu As Integer
                ' The file's time must be within 24 hours of now in either direction. DateDiff
                ' counts hour boundaries, so a file 30 hours old gives 30 and is rejected.
                hu = Math.Abs(DateDiff(DateInterval.Hour, FO_FILEDATETIME, Now))
                If hu > 24 Then
                    LState.Text = "状态：非法扫码支付截图！请检查核实，请勿想歪了哟..."
                    Threading.Thread.Sleep(1000)
                    My.Application.DoEvents()
                ElseIf hu <= 24 Then
                    Dim _currentPoint As Integer = -1
                    ' BCmdCharge.Tag holds two space-separated keyword lists joined by a bar. The
                    ' first list is checked below, and the second only if the first fails.
                    Dim CardNoArr() As String = Split(BCmdCharge.Tag, "|")
                    Dim CardNoArrGelements() As String = CardNoArr(0).Split(" ")
                    Dim CardNoArrLelements() As String = CardNoArr(1).Split(" ")

                    Dim CardNoArrGelementsIDX As Integer = CardNoArrGelements.GetUpperBound(0)
                    Dim CardNoArrLelementsIDX As Integer = CardNoArrLelements.GetUpperBound(0)

                    ' Starts as ChQRCode.Tag. The first missing keyword replaces it with a random
                    ' fraction from Rnd, so the whole-token test that follows normally fails.
                    Dim ChuJiXingNumTmp As String = ChQRCode.Tag
                    For ii As Integer = 0 To CardNoArrGelementsIDX
                        Try '20191219
                            ' A keyword that is missing exactly can still pass in a partial form.
                            ' Index 0 passes on its first three characters, the text from its
                            ' second character, or its fourth character. Index 1 passes on the
                            ' text from its third character, its first character, its last two, or
                            ' with 维 replaced by 二. Index 2 passes with 火 inserted after its first
                            ' character, or on its first or last character. Index 5 passes on its
                            ' first two characters followed by 时 or 间. Other indexes have no
                            ' fallback.
                            If InStr(strText, CardNoArrGelements(ii), CompareMethod.Binary) = 0 Then
                                If ii = 2 Then
                                    If InStr(strText, VB.Left(CardNoArrGelements(ii), 1) + "火" + Mid(CardNoArrGelements(ii), 2), CompareMethod.Binary) = 0 And InStr(strText, VB.Left(CardNoArrGelements(ii), 1), CompareMethod.Binary) = 0 And InStr(strText, VB.Right(CardNoArrGelements(ii), 1), CompareMethod.Binary) = 0 Then
                                        ChuJiXingNumTmp = VB.Rnd
                                        Exit For
                                    End If
                                ElseIf ii = 1 Then
                                    If InStr(strText, Mid(CardNoArrGelements(ii), 3), CompareMethod.Binary) = 0 And InStr(strText, VB.Left(CardNoArrGelements(ii), 1), CompareMethod.Binary) = 0 And InStr(strText, VB.Right(CardNoArrGelements(ii), 2), CompareMethod.Binary) = 0 And InStr(strText, Replace(CardNoArrGelements(ii), "维", "二", 1, -1, CompareMethod.Binary), CompareMethod.Binary) = 0 Then
                                        ChuJiXingNumTmp = VB.Rnd
                                        Exit For
                                    End If
                                ElseIf ii = 5 Then
                                    If InStr(strText, VB.Left(CardNoArrGelements(ii), 2) + "时", CompareMethod.Binary) = 0 And InStr(strText, VB.Left(CardNoArrGelements(ii), 2) + "间", CompareMethod.Binary) = 0 Then
                                        ChuJiXingNumTmp = VB.Rnd
                                        Exit For
                                    End If
                                ElseIf ii = 0 Then
                                    If InStr(strText, VB.Left(CardNoArrGelements(ii), 3), CompareMethod.Binary) = 0 And InStr(strText, Mid(CardNoArrGelements(ii), 2), CompareMethod.Binary) = 0 And InStr(strText, Mid(CardNoArrGelements(ii), 4, 1), CompareMethod.Binary) = 0 Then
                                        ChuJiXingNumTmp = VB.Rnd
                                        Exit For
                                    End If
                                Else
                                    ChuJiXingNumTmp = VB.Rnd
                                    Exit For
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next

                    Dim idxKuo As Integer
                    Dim fullCardNoRet As String
                    ' Padding both sides with spaces makes this a whole-token test, so a tag of 12
                    ' does not match inside 123. When the first list passed, _currentPoint becomes
                    ' 0 and the amount is read after Label1.Tag.
                    If InStr(" " & ChuJiXingNumTmp & " ", " " & ChQRCode.Tag & " ") <> 0 Then
                        _currentPoint = 0
                        Dim strKuo As String = Label1.Tag

                        fullCardNoRet = ""
                        idxKuo = InStr(strTextOrg, strKuo, CompareMethod.Binary)
                        ' When Label1.Tag is not found, looser forms are tried in turn: without ?,
                        ' without 火, without -, the first and third characters of
                        ' Form1.Label1.Tag, - followed by the first character, the text from the
                        ' third character, the first character alone, and the third character
                        ' alone. Whichever form is tried last becomes strKuo.
                        If idxKuo = 0 Then
                            strKuo = Replace(strKuo, "?", "")
                            idxKuo = InStr(strTextOrg, strKuo, CompareMethod.Binary)
                            If idxKuo = 0 Then
                                fullCardNoRet = Replace(strKuo, "火", "")
                                idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                If idxKuo = 0 Then
                                    fullCardNoRet = Replace(strKuo, "-", "")
                                    idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                    If idxKuo = 0 Then
                                        fullCardNoRet = Replace(fullCardNoRet, "-", "")
                                        idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                        If idxKuo = 0 Then
                                            fullCardNoRet = VB.Left(Form1.Label1.Tag, 1) + Mid(Form1.Label1.Tag, 3, 1)
                                            idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                            If idxKuo = 0 Then
                                                fullCardNoRet = "-" + VB.Left(strKuo, 1)
                                                idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                                If idxKuo = 0 Then
                                                    fullCardNoRet = Mid(strKuo, 3)
                                                    idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                                    If idxKuo = 0 Then
                                                        fullCardNoRet = VB.Left(strKuo, 1)
                                                        idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                                        If idxKuo = 0 Then
                                                            fullCardNoRet = Mid(strKuo, 3, 1)
                                                            idxKuo = InStr(strText, fullCardNoRet, CompareMethod.Binary)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        strKuo = fullCardNoRet
                                    Else
                                        strKuo = fullCardNoRet
                                    End If
                                Else
                                    strKuo = fullCardNoRet
                                End If
                            End If
                        End If

                        ' Val reads the leading number and stops at the first other character.
                        ' Text after the match such as -58.00元 becomes 58.00元 once the dash is
                        ' removed, and yields 58.
                        sumChargeCash = Val(Replace(Mid(strTextOrg, idxKuo + Len(strKuo)), "-", ""))
                    Else
                        ' The second list is tried with a fresh copy of the tag. Its fallbacks
                        ' are: index 0 on its first character or the text from its third
                        ' character, indexes 1 and 3 on the text from their second character, and
                        ' index 2 on characters two and three or the text from its third
                        ' character.
                        ChuJiXingNumTmp = ChQRCode.Tag

                        For ii As Integer = 0 To CardNoArrGelementsIDX
                            Try '20191219
                                If InStr(strText, CardNoArrLelements(ii), CompareMethod.Binary) = 0 Then
                                    If Err.Number = 0 Then
                                    Else
                                        Exit For
                                    End If
                                    If ii = 0 Then
                                        If InStr(strText, VB.Left(CardNoArrLelements(ii), 1), CompareMethod.Binary) = 0 And InStr(strText, Mid(CardNoArrLelements(ii), 3), CompareMethod.Binary) = 0 Then
                                            ChuJiXingNumTmp = VB.Rnd
                                            Exit For
                                        End If
                                    ElseIf ii = 1 Then
                                        If InStr(strText, Mid(CardNoArrLelements(ii), 2), CompareMethod.Binary) = 0 Then
                                            ChuJiXingNumTmp = VB.Rnd
                                            Exit For
                                        End If
                                    ElseIf ii = 2 Then
                                        If InStr(strText, Mid(CardNoArrLelements(ii), 2, 2), CompareMethod.Binary) = 0 And InStr(strText, Mid(CardNoArrLelements(ii), 3), CompareMethod.Binary) = 0 Then
                                            ChuJiXingNumTmp = VB.Rnd
                                            Exit For
                                        End If
                                    ElseIf ii = 3 Then
                                        If InStr(strText, Mid(CardNoArrLelements(ii), 2), CompareMethod.Binary) = 0 Then
                                            ChuJiXingNumTmp = VB.Rnd
                                            Exit For
                                        End If
                                    Else
                                        ChuJiXingNumTmp = VB.Rnd
                                        Exit For
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        Next

                        ' The amount anchor is BNReg.Tag, then the same value with its first
                        ' character dropped, then with its first two dropped. Val starts one
                        ' character past the match, so for an anchor followed by a colon it reads
                        ' the number after the colon.
                        Dim strKuo As Object = BNReg.Tag
                        idxKuo = InStr(strTextOrg, strKuo, CompareMethod.Binary)
                        If idxKuo = 0 Then
                            strKuo = Mid(strKuo, 2)
                            idxKuo = InStr(strTextOrg, strKuo, CompareMethod.Binary)
                            If idxKuo = 0 Then
                                strKuo = Mid(strKuo, 2) '20191219
                                idxKuo = InStr(strTextOrg, strKuo, CompareMethod.Binary)
                            End If
                        End If

                        sumChargeCash = Val(Mid(strTextOrg, idxKuo + Len(strKuo) + 1))
                    End If

                    ' A zero amount repeats recognition on the same image. numsss reaches 11
                    ' before giving up, so one round makes at most 11 attempts.
                    If sumChargeCash = 0 And numsss <= 10 Then
                        GoTo again
                    End If
                    ' Leaving here skips the code at the end that shows BCmdCharge and enables
                    ' BCharge again.
                    If sumChargeCash = 0 Then
                        LState.Text = "状态：校验失败，请联系QQ10000001人工充值。"
                        Exit Sub
                    End If
                    ' Runs while the amount is below Sum. It looks for a 14-digit time stamp with
                    ' a year from 2020 to 2099 and reshapes yyyyMMddHHmmss into yyyy-MM-dd
                    ' HH:mm:ss. IsDate then rejects impossible values such as month 19.
                    While sumChargeCash < Sum
                        LState.Text = "状态：您的支付额小于标示的额度，请补足差价，联系QQ10000001人工充值。"
                        If Regex.IsMatch(strText, "20[2-9]\d[0-2]\d[0-3]\d[0-2]\d[0-5]\d[0-5]\d") Then
                            Dim Lpid As Match = Regex.Match(strText, "20[2-9]\d[0-2]\d[0-3]\d[0-2]\d[0-5]\d[0-5]\d")
                            Provider_Name = Lpid.Value
                            Provider_Name = VB.Left(Provider_Name, 4) + "-" + Mid(Provider_Name, 5, 2) + "-" + Mid(Provider_Name, 7, 2) + " " + Mid(Provider_Name, 9, 2) + ":" + Mid(Provider_Name, 11, 2) + ":" + Mid(Provider_Name, 13)
                            If IsDate(Provider_Name) Then
                                ForDate = Provider_Name
                                ChQRCode.Checked = True

                                Dim dmsg As MsgBoxResult = MsgBox("您的支付额小于标示的额度，请补足差价！" & vbCrLf & _
                                                                  "要立即补足差价吗(如果立即补足差价，请先扫码补足之后，将支付成功截图保存并发送到QQ好友上后导入保存到电脑上待用。)？", vbCritical + vbYesNo + vbQuestion, "消息")
                                If dmsg = vbYes Then
                                    ' When the user agrees, GetSupply's result is added and the
                                    ' loop tests the total again. Otherwise the jump to nextround
                                    ' leaves the loop and ends the round.
                                    sumChargeCash += GetSupply(ocrRecognizer, LState, Me, False, ForDate, strOCRImagePath)
                                    Continue While
                                End If
                            End If
                        End If
                        System.Threading.Thread.Sleep(1000)
                        My.Application.DoEvents()

                        GoTo nextround
                    End While

                    ' The keyword result is tested again here, so a failed list stops the charge
                    ' even when the amount is large enough.
                    If InStr(" " & ChuJiXingNumTmp & " ", " " & ChQRCode.Tag & " ") = 0 Then
                        LState.Text = "状态：非法扫码支付截图！请检查核实，请勿想歪了哟...."
                        Threading.Thread.Sleep(1000)
                        My.Application.DoEvents()

                    ElseIf InStr(" " & ChuJiXingNumTmp & " ", " " & ChQRCode.Tag & " ") > 0 And sumChargeCash >= Sum Then
                        ' _currentPoint 0 means the first keyword list passed. An 8-digit date in
                        ' the text must lie at most one day boundary from the file's time. A digit
                        ' run containing that date pattern, with at least one digit on each side,
                        ' must also be 24 to 36 characters long. Only then is passFlag set.
                        If _currentPoint = 0 Then
                            If Regex.IsMatch(strText, "20[2-9]\d[0-2]\d[0-3]\d") Then
                                Dim Lpid As Match = Regex.Match(strText, "20[2-9]\d[0-2]\d[0-3]\d")
                                Provider_Name = Lpid.Value
                                Provider_Name = VB.Left(Provider_Name, 4) + "-" + Mid(Provider_Name, 5, 2) + "-" + VB.Right(Provider_Name, 2) + ""

                            End If
                            If Not IsDate(Provider_Name) Then
                                LState.Text = "状态：非法扫码支付截图！请检查核实，请勿想歪了哟...."
                                Threading.Thread.Sleep(1000)
                                My.Application.DoEvents()
                            Else
                                Provider_Name = CDate(Provider_Name)
                                hu = Math.Abs(DateDiff(DateInterval.Day, CDate(Provider_Name), FO_FILEDATETIME))
                                If hu > 1 Then
                                    LState.Text = "状态：请勿使用过期的或重复使用...."
                                    Threading.Thread.Sleep(1000)
                                    My.Application.DoEvents()
                                Else
                                    Dim Lpid As Match = Regex.Match(strText, "\d+20[2-9]\d[0-2]\d[0-3]\d+")
                                    Provider_Name = Lpid.Value
                                    If Len(Provider_Name) >= 24 And Len(Provider_Name) <= 36 Then
                                        LState.Text = "状态：验证通过，即将自动充值中..."
                                        Threading.Thread.Sleep(1000)
                                        My.Application.DoEvents()

                                        passFlag = 1
                                    Else
                                        LState.Text = "状态：自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！"
                                        Threading.Thread.Sleep(1000)
                                        My.Application.DoEvents()
                                    End If
                                End If
                            End If
                        Else
                            ' For the second list, a run of at least 24 digits must appear before
                            ' the same date and digit-run checks are made.
                            If Not Regex.IsMatch(strText, "\d{24,36}") Then
                                LState.Text = "状态：非法扫码支付截图！请检查核实，请勿想歪了哟...."
                            Else
                                If Regex.IsMatch(strText, "20[2-9]\d[0-2]\d[0-3]\d") Then
                                    Dim Lpid As Match = Regex.Match(strText, "20[2-9]\d[0-2]\d[0-3]\d")
                                    Provider_Name = Lpid.Value
                                    Provider_Name = VB.Left(Provider_Name, 4) + "-" + Mid(Provider_Name, 5, 2) + "-" + VB.Right(Provider_Name, 2) + ""
                                End If
                                If Not IsDate(Provider_Name) Then
                                    LState.Text = "状态：非法扫码支付截图！请检查核实，请勿想歪了哟...."
                                Else
                                    Provider_Name = CDate(Provider_Name)
                                    hu = Math.Abs(DateDiff(DateInterval.Day, CDate(Provider_Name), FO_FILEDATETIME))
                                    If hu <= 1 Then
                                        Dim Lpid As Match = Regex.Match(strText, "\d+20[2-9]\d[0-2]\d[0-3]\d+")
                                        Provider_Name = Lpid.Value
                                        If Len(Provider_Name) >= 24 And Len(Provider_Name) <= 36 Then
                                            LState.Text = "状态：验证通过，即将自动充值中..."
                                            Threading.Thread.Sleep(1000)
                                            My.Application.DoEvents()

                                            passFlag = 1
                                        Else
                                            LState.Text = "状态：自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！"
                                            Threading.Thread.Sleep(1000)
                                            My.Application.DoEvents()
                                        End If
                                    Else
                                        LState.Text = "状态：自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！"
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

' iii counts rounds. A round that does not set passFlag goes back to retrytext until 10 rounds
' have run, each with up to 11 recognition attempts on the same image.
nextround:
        iii += 1
        If iii < 10 And passFlag <> 1 Then
            GoTo retrytext
        End If
        '自动充值 20191225
        If passFlag = 1 And InStr(" " & ChQRCode.Tag & " ", " " & passFlag & " ") And sumChargeCash >= Sum Then
            ' Reached when passFlag is 1, ChQRCode.Tag holds 1 as a whole token, and the amount is
            ' at least Sum. In the mixed And, True converts to -1, so any non-zero InStr result
            ' keeps the test true.
            ChPub.Tag = ChQRCode.Tag
            ' With UpMode set, PubRegDate records the time and Form1's update link is shown
            ' instead of charging. Otherwise AutoCh is set and BCharge_Click runs with the same
            ' sender and arguments.
            If UpMode = True Then
                PubRegDate = Now
                LState.Text = "状态：验证通过，请关闭本登录窗体，返回主界面，双击右下角的【检查更新】以更新到最新版！"
                Form1.ChPub.Visible = False
                Form1.LUpdate.Visible = True
                Form1.LUpdate.Enabled = True
                BChange.Enabled = False
                TCardNo.Enabled = False

                Threading.Thread.Sleep(1000)
                My.Application.DoEvents()
            Else
                AutoCh = True

                LState.Text = "状态：验证通过，即将自动充值中..."
                Threading.Thread.Sleep(1000)
                My.Application.DoEvents()
                BCharge_Click(sender, e)
            End If
        Else
            BCmdCharge.Visible = True
            BCharge.Enabled = True
            ' The failure text is appended only if the status does not already contain it, so
            ' repeated failures do not stack the same line.
            If InStr(LState.Text, "自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！") = 0 Then
                LState.Text = LState.Text & vbCrLf & "自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！"
            End If
            Threading.Thread.Sleep(1000)
            My.Application.DoEvents()

        End If

    End Sub

End Class
