Imports System.Threading.Thread
Imports System.Math
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the charge button. It checks the entered card code against the stored user name and
    ''' password, then tries to confirm the card in up to three steps: a web request shown in the WB
    ''' browser, a second URL taken from LCharge.Tag, and a local helper program copied into
    ''' ChrgPath. The charge counts as accepted if a reply contains "Refill Ok!", if auto-charge
    ''' mode is on, or if the marker file named by TCardNo.Tag exists and the card's first digit
    ''' equals UType. On success it works out the remaining days, writes a start date into the Title
    ''' property of a Word document through Aspose.Words, saves settings and unlocks the main form.
    ''' On failure it counts attempts and locks the form after the sixth.
    ''' </summary>
    Private Sub BCharge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BCharge.Click
        Dim Lostdays As String
        Dim IsCdCh As Boolean
        Dim HasLeftDays As Boolean
        Dim IsOK As Boolean
        Dim MDate As DateTime
        Dim LNewDate, Ct As String
        ' Starts very large so that an unmatched RegDTType still reports a huge day count.
        Dim Lastdays As Long = 9999999999999
        Ct = TCardNo.Text
        Dim MonthDays As Long = 30
        ' MyCodes is a placeholder that is later replaced with the card code before the request is
        ' sent.
        Dim URL As String = Label6.Tag & TUser.Text & "&Code=MyCodes&App=" & "DCDocBatDo" & "&year=&MulN=1&Charges=0"
        Dim CardNo1 As String
        Dim CardType As Integer
        Dim RegInfo() As String
        Dim LastLen As Integer
        ' If the download fails, the same query is sent to HostIP instead of the named host.
        Dim IsDown As Boolean = mDownloadFile("http://www.charge-host.example/downs/Info.txt", AppPath & "\Info.txt")
        If Not IsDown Then
            URL = Replace(URL, "www.charge-host.example", HostIP)
        End If
        ' A card may end in ".xyz" that encodes a day count. LastLen is 0 when the text has no
        ' dot.
        LastLen = InStrRev(Ct, ".")
        LNewDate = ""
        ' Takes the text after the last dot, or the whole code when there is no dot.
        Dim Lastlenstr As String = Mid(Ct, LastLen + 1)
        ' Len(" " & TotalPrice & " ") - 1 equals Len(TotalPrice) + 1, so this drops as many
        ' leading characters as TotalPrice has. For example, a TotalPrice of "12" makes the text
        ' start at position 3.
        Lastlenstr = Mid(Lastlenstr, Len(" " & TotalPrice & " ") - 1)
        Dim tu As Integer
        Dim MStr As String
        Dim Pos As Integer
        If LastLen <> 0 Then
            Lostdays = Lastlenstr
            If Lostdays <> "" Then
                MStr = ""
                tu = Lostdays.Length
                If RegType = 0 Then
                    If tu > 2 Then tu = 2
                ElseIf tu > 3 Then
                    tu = 3
                End If
                ' Reverses the first three characters by prepending each one, so "081" becomes
                ' "180".
                For Pos = 1 To 3
                    MStr = Mid(Lostdays, Pos, 1) & MStr
                Next
                ' Val turns the reversed digits into a number, which is stored back as a string.
                ' It is then capped by RegType: 30, 183 or 366 days, or 999999999 for any other
                ' type.
                Lostdays = Val(MStr)
                If RegType = 0 Then
                    If Val(Lostdays) > 30 Then Lostdays = 30
                ElseIf RegType = 1 Then
                    If Val(Lostdays) > 183 Then Lostdays = 183
                ElseIf RegType = 2 Then
                    If Val(Lostdays) > 366 Then Lostdays = 366
                Else
                    Lostdays = 999999999
                End If
            End If
            ' Removes the day suffix so that only the card code is sent to the servers.
            Ct = Strings.Left(Ct, LastLen - 1)
        ElseIf AutoCh Then
            If ChOneDay.Checked = True Then
                Lostdays = 1
                LNewDate = 1
                MonthDays = 1
            ElseIf RegDTType = 0 Then
                Lostdays = 30
                LNewDate = 30
                MonthDays = 30
            ElseIf RegDTType = 1 Then
                Lostdays = 183
                LNewDate = 183
                MonthDays = 183
            ElseIf RegDTType = 2 Then
                Lostdays = 366
                LNewDate = 366
                MonthDays = 999
            Else
                Lostdays = 999999999
                LNewDate = 999999999
                MonthDays = 999999999
            End If
        End If
        Dim RRstr As String = HasRegStr
        Dim Crdt As String
        Dim Vldt As String
        Dim MyMDate As DateTime
        Dim WaitSec As Integer
        Dim ChrgURL As String
        Dim WaitSec2 As Integer
        Dim MStartAPro As Process
        Dim WaitSec3 As Integer
        Dim MyTime As DateTime
        Dim quanju As String
        Dim BConv As Aspose.Words.Document
        Dim MyNewDate As DateTime
        ' HasRegStr holds the registered user name and password, separated by a carriage return.
        RegInfo = RRstr.Split(ChrW(13))
        BCharge.Enabled = False
        ' Dir returns an empty string when the helper file is missing, so a charge is refused
        ' before any request is made.
        If Dir(AppPath & "\" & TUser.Tag & TPassword.Tag) = "" Then
            LState.Text = "状态：程序异常，请向作者重新索取升级包！"
            Beep()
        ElseIf TCardNo.Text.Trim = "" And AutoCh = False Then
            LState.Text = "状态：请先输入充值卡号！"
            Beep()
        ElseIf RegInfo(0).Trim <> TUser.Text.Trim Then
            LState.Text = "状态：用户名错误，充值失败！"
            Beep()
        ElseIf RegInfo(1).Trim <> TPassword.Text.Trim Then
            LState.Text = "状态：密码错误，充值失败！"
            Beep()
        Else
            TCardNo.Enabled = False
            ' The first character is the card type and the rest is passed to the helper program.
            CardNo1 = Mid(TCardNo.Text, 2)

            ' Once set, On Error Resume Next stays in force for the rest of the procedure. So if
            ' the first character is not a digit, CardType silently stays 0.
            On Error Resume Next
            CardType = Strings.Left(TCardNo.Text, 1)
            On Error Resume Next
            ' Deletes any leftover marker file, so that only a file created during this attempt
            ' can satisfy the success test below.
            Kill(ChrgPath & "\" & TCardNo.Tag)

            Crdt = CardNo1
            LastLen = InStrRev(Crdt, ".")
            SaveSetting("DCDocBatDo", "Default", "serials", Ct)
            MyMDate = Now()
            Vldt = ""
            If NetRegMode = True And AutoCh = False And UpMode = False Then

                If AutoCh = True Then
                    Ct = Replace(CStr(Rnd()) & CStr(Rnd()) & CStr(Rnd()), ".", "")
                End If
                URL = Replace(URL, "MyCodes", Ct)
                ' Loading about:blank first clears the previous page, so an old title is not read
                ' as this reply.
                WB.Navigate("about:blank")
                My.Application.DoEvents()

                WB.Navigate(URL)

                MyMDate = Now()
                ' Processes window messages for at most about 11 seconds while the page loads.
                ' After a timeout, whatever partial page is present is read.
                Do
                    My.Application.DoEvents()
                    WaitSec = DateDiff(DateInterval.Second, MyMDate, Now())
                Loop While WaitSec <= 10 AndAlso (WB.IsBusy = True Or WB.ReadyState <> WebBrowserReadyState.Complete)

                Vldt = WB.Document.Title
                ' Uses the page text when the reply sets no title.
                If Vldt = "" Then Vldt = WB.DocumentText
                If InStr(Vldt, "Used Code!") Then
                    IsCdCh = True
                    ' A used code goes straight to the failure branch and skips the second server
                    ' and the helper program.
                    GoTo TryCDCh

                End If
                If InStr(Vldt, "Refill Ok!") Then
                    IsOK = True
                    LogRegDate = Now().Date
                End If
            End If
            ' And binds tighter than Or here. The second server is tried when the first gave
            ' neither result, or whenever NetRegMode is off, but never in update mode.
            If (IsOK = False And IsCdCh = False Or NetRegMode = False) And UpMode = False Then
                If AutoCh = True Then
                    Ct = Replace(CStr(Rnd()) & CStr(Rnd()) & CStr(Rnd()), ".", "")
                End If
                ChrgURL = Replace(LCharge.Tag, "MyCodes", Ct)
                WB.Navigate(ChrgURL)

                MyMDate = Now()
                Do
                    My.Application.DoEvents()
                    WaitSec2 = DateDiff(DateInterval.Second, MyMDate, Now())
                Loop While WaitSec2 <= 10 AndAlso (WB.IsBusy = True Or WB.ReadyState <> WebBrowserReadyState.Complete)
                Vldt = WB.Document.Title
                If Vldt = "" Then Vldt = WB.DocumentText
                If InStr(Vldt, "Used Code!") Then
                    IsCdCh = True

                    GoTo TryCDCh
                End If
                If InStr(Vldt, "Refill Ok!") Then
                    IsOK = True
                End If
            End If
            ' This means (not OK and not auto-charge) or update mode. It starts the helper copied
            ' from AppPath and waits two seconds before the marker file is checked.
            If IsOK = False And AutoCh = False Or UpMode Then


                On Error Resume Next
                FileCopy(AppPath & "\" & TUser.Tag & TPassword.Tag, ChrgPath & "\" & TUser.Tag & BCharge.Tag)
                MStartAPro = New Process
                MStartAPro.StartInfo.FileName = TUser.Tag & BCharge.Tag
                MStartAPro.StartInfo.Arguments = CardNo1
                ' The working directory is given as a short path, which avoids spaces in the
                ' helper's folder.
                MStartAPro.StartInfo.WorkingDirectory = ShortPath(ChrgPath)
                MStartAPro.Start()
                Sleep(2000)

            End If
            If (Dir(ChrgPath & "\" & TCardNo.Tag) <> "" And CardType = UType) Or IsOK = True Or AutoCh = True Then

                SaveSetting("DCDocBatDo", "Default", "RegT", RegDTType)
                SaveSetting("DCDocBatDo", "Default", "CustRegType", CustRegType)
                ' In update mode a successful check only unlocks the update link, then jumps to
                ' the shared cleanup.
                If UpMode = True Then
                    Form1.ChPub.Visible = False
                    Form1.LUpdate.Visible = True
                    Form1.LUpdate.Enabled = True

                    BChange.Enabled = False
                    TCardNo.Enabled = False
                    ChQRCode.Enabled = False
                    ChQRCode.Checked = False
                    BCmdCharge.Visible = False
                    LState.Text = "状态：验证通过，请关闭本登录窗体，返回主界面，双击右下角的【检查更新】以更新到最新版！"
                    GoTo ChEnd
                End If
                LogRegDate = Now().Date

                ' For type 0 the 30 is replaced at once by MonthDays, which is 1, 30 or 999999999
                ' in auto-charge mode and 30 otherwise.
                If RegDTType = 0 Then
                    Lastdays = 30
                    Lastdays = MonthDays
                    MyLeftDays = MonthDays
                ElseIf RegDTType = 1 Then
                    Lastdays = 183
                    ' If Lostdays was never set because the card had no suffix, it is Nothing.
                    ' Nothing compares equal to "", so the default period stays in effect.
                    If Lostdays <> "" Then
                        Lastdays = Lostdays
                        HasLeftDays = True
                    End If
                    MyLeftDays = Lastdays
                ElseIf RegDTType = 2 Then
                    Lastdays = 366
                    If Lostdays <> "" Then
                        Lastdays = Lostdays
                        HasLeftDays = True
                    End If

                    MyLeftDays = Lastdays
                ElseIf RegDTType = 4 Then
                    If CustRegType = 0 Then
                        Lastdays = 30
                        If Lostdays <> "" Then
                            Lastdays = Lostdays
                            HasLeftDays = True
                        End If
                    ElseIf CustRegType = 1 Then
                        Lastdays = 183
                        If Lostdays <> "" Then
                            Lastdays = Lostdays
                            HasLeftDays = True
                        End If

                    ElseIf CustRegType = 2 Then
                        Lastdays = 366

                        If Lostdays <> "" Then
                            Lastdays = Lostdays
                            HasLeftDays = True
                        End If
                    End If
                    MyLeftDays = Lastdays
                ElseIf RegDTType = 3 Then

                    Lastdays = 99999999999
                    MyLeftDays = Lastdays
                End If

                ' The template document is copied to AppPur, edited there, and later copied back
                ' over the template.
                quanju = AppPur

                On Error Resume Next
                Kill(quanju)
                On Error Resume Next
                FileCopy(AppPath & "\" & ChOffline.Tag & LPrice.Tag, quanju)

                BConv = New Aspose.Words.Document(quanju)
                If AutoCh = True Then
                    If ChOneDay.Checked = True Then
                        Lostdays = 1
                        LNewDate = 1
                        MonthDays = 1
                        MyLeftDays = Lastdays
                    ElseIf RegDTType = 0 Then
                        Lostdays = 30
                        LNewDate = 30
                        MonthDays = 30
                        MyLeftDays = Lastdays
                    ElseIf RegDTType = 1 Then
                        Lostdays = 183
                        LNewDate = 183
                        MonthDays = 183
                    ElseIf RegDTType = 2 Then
                        Lostdays = 366
                        LNewDate = 366
                        MonthDays = 999
                    Else
                        Lostdays = 999999999
                        LNewDate = 999999999
                        MonthDays = 999999999
                    End If
                End If
                ' Offline cards with a suffix are backdated so that the fixed period leaves
                ' exactly Lastdays. With type 1 and Lastdays 100, the date is today minus 83 days.
                If NetRegMode = False And HasLeftDays = True Then

                    If RegDTType = 1 Then
                        MDate = DateAdd(DateInterval.Day, -183 + Lastdays, Now().Date)
                    ElseIf RegDTType = 2 Then
                        MDate = DateAdd(DateInterval.Day, -366 + Lastdays, Now().Date)
                    End If

                    LogRegDate = MDate

                    BConv.BuiltInDocumentProperties.Title = MDate.Year & "-" & Format(MDate.Month, "00") & "-" & Format(MDate.Day, "00")
                ElseIf LNewDate <> "" Then
                    ' This shifts the start by LNewDate minus 30 days. For example, 183 gives
                    ' today plus 153 days, and 1 gives today minus 29 days.
                    MyNewDate = DateAdd(DateInterval.Day, Val(LNewDate) - 30, Now().Date)
                    BConv.BuiltInDocumentProperties.Title = MyNewDate.Year & "-" & Format(MyNewDate.Month, "00") & "-" & Format(MyNewDate.Day, "00")
                    LogRegDate = MyNewDate
                Else
                    BConv.BuiltInDocumentProperties.Title = Now().Year & "-" & Format(Now().Month, "00") & "-" & Format(Now().Day, "00")
                    LogRegDate = Now().Date
                End If


                ' The price is kept in the document's LastSavedBy property alongside the date in
                ' Title.
                BConv.BuiltInDocumentProperties.LastSavedBy = TotalPrice
                On Error Resume Next
                BConv.Save(quanju)
                BConv = Nothing


                On Error Resume Next
                Kill(AppPath & "\" & ChOffline.Tag & LPrice.Tag)
                ' The registry key includes a leading space, so any code that reads it must use
                ' the same spelling.
                SaveSetting("DCDocBatDo", "Default", " LogReg", LogRegDate)
                Form1.TVLD.Enabled = True
                LState.ForeColor = Color.Blue
                On Error Resume Next
                ' Puts the edited document back in the template's place. The working copy is
                ' deleted below.
                File.Copy(quanju, AppPath & "\" & ChOffline.Tag & LPrice.Tag)
                LState.Text = "充值成功！还剩" & Lastdays & "天！"

                BChange.Enabled = False
                TCardNo.Enabled = False
                TCardNo.Text = ""
                On Error Resume Next
                Kill(quanju)
                VLD = True
                Abrt = False
                VIPVld = True
                Form1.BLogin.Enabled = False
                Form1.BLogin.Text = "已登录"
                Form1.ChBat.Enabled = True
                Form1.ChBat.Checked = True
                Form1.ChReadAndDo.Enabled = True
                Form1.ChStep.Enabled = True
                If MyTries = True Then
                    MyTries = False
                    Form1.Timer1.Enabled = False
                    Form1.Ltry.Visible = False
                End If
                BNewReg.Enabled = False
                TUser.Enabled = False
                TPassword.Enabled = False
                BRecover.Enabled = False
                BCharge.Enabled = False
                BNewReg.Tag = ""
                MyTime = Now

                ' Keeps the success message on screen for five seconds while still processing
                ' messages, before the form is disposed.
                Do
                    WaitSec3 = DateDiff(DateInterval.Second, MyTime, Now)
                    My.Application.DoEvents()
                Loop While WaitSec3 < 5
                SaveSetting("DCDocBatDo", "Default", "Chgs", Now().Year & "-" & Format(Now().Month, "00") & "-" & Format(Now().Day, "00"))
                Me.Dispose()
            Else
' Reached by a failed check, or by a jump from either server when it reports a used code.
TryCDCh:
                LState.ForeColor = Color.Red
                Iligaltry += 1
                TCardNo.Enabled = True
                ' Five failures are tolerated. The sixth saves a timestamp and disables charging.
                If Iligaltry > 5 Then

                    SaveSetting("DCDocBatDo", "Default", "IligalTry", Now().Year & "-" & Format(Now().Month, "00") & "-" & Format(Now().Day, "00") & " " & Format(Now().Hour, "00") & ":" & Format(Now().Minute, "00") & ":" & Format(Now().Second, "00"))
                    LState.Text = "您尝试非法充值的次数太多，请端正光明行事，请您到小黑屋面壁10小时，如需要解封，请QQ12345678有偿解封！"
                    BCharge.Enabled = False
                    TCardNo.Enabled = False
                    HasBan = True

                    Timer1.Enabled = True
                    ' 60*60*10 = 36000, the number of seconds in the ten hours the message states.
                    Timer1.Tag = 60 * 60 * 10

                ElseIf IsCdCh = True Then
                    ' The count goes down with each failure. After the second failure it shows 3,
                    ' and after the fifth it shows 0.
                    LState.Text = "状态：充值失败(已用过的失效充值码...)！尝试次数剩余" & 5 - Iligaltry
                Else
                    LState.Text = "状态：充值失败(非法充值密码)！尝试次数剩余" & 5 - Iligaltry
                End If

            End If
' Reached after success, after failure and from update mode, so the marker file is always removed
' once the attempt ends.
ChEnd:
            On Error Resume Next
            Kill(ChrgPath & "\" & TCardNo.Tag)
        End If
        ' Runs on every path, including the early validation failures, so the button can be
        ' pressed again.
        BCharge.Enabled = True
    End Sub
End Class
