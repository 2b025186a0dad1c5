Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Registration needs both trimmed boxes filled. Recover is offered only while BRecover.Tag is
    ''' empty, since Nothing compares equal to "". Charging also needs a trimmed card number of at
    ''' least 12 characters, no ban and an enabled card box.
    ''' </summary>
    Private Sub TUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TUser.TextChanged
        BNewReg.Enabled = TUser.Text.Trim <> "" And TPassword.Text.Trim <> ""
        BRecover.Enabled = TUser.Text.Trim <> "" And BRecover.Tag <= ""
        BCharge.Enabled = TCardNo.Text.Trim.Length >= 12 And TUser.Text.Trim <> "" And TPassword.Text.Trim <> "" And Not HasBan And TCardNo.Enabled
        BCharge.Enabled = TCardNo.Text.Trim.Length >= 12 And TUser.Text.Trim <> "" And TPassword.Text.Trim <> "" And Not HasBan And TCardNo.Enabled
    End Sub

    ''' <summary>
    ''' Only the registration button follows the password box; the recover and charge states are set
    ''' from the user box.
    ''' </summary>
    Private Sub TPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TPassword.TextChanged
        BNewReg.Enabled = TUser.Text.Trim <> "" And TPassword.Text.Trim <> ""
    End Sub

    Private Sub TUser_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TUser.Validating
        TUser.Text = TUser.Text.Trim
    End Sub

    Private Sub TPassword_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TPassword.Validating
        TPassword.Text = TPassword.Text.Trim
    End Sub

    Private Sub FLogin_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Records the logout in the settings before the marker file is deleted; the error handler
        ' lets a missing file pass.
        SaveSetting("DCDocBatDo", "Default", "LogOutOk", "1")
        On Error Resume Next
        Kill(AppPath + "\LogoutOk.dll")
    End Sub
    Private Sub FLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' CloseAll is set when the main form closes. Until then, a logged-in form cancels the
        ' close and only hides, so its fields and state survive for the next ShowDialog.
        If CloseAll Then
            If NetRegMode And Haslogin = True Then
                Dim Str As String
                Dim Str2 As String
                Dim Str3 As Boolean
                Str2 = "http://www.vendor-site.example/kma/downs/AutoReg/Loginout.php?user=" + TUser.Text.Trim + _
                    "&pwd=" + TPassword.Text.Trim + "&CodeBuy=0000000&Login=on&LoginOut=on&App=DCDocBatDo&Mul=1&YearCode=&CJQBB=NULL"
                ' Probing the main site by fetching Info.txt decides the host; on failure the
                ' request goes to HostIP from the settings instead.
                Str3 = mDownloadFile("http://www.vendor-site.example/downs/Info.txt", AppPath + "\Info.txt")
                If Str3 = False Then
                    Str2 = Replace(Str2, "www.vendor-site.example", HostIP)
                End If
                On Error Resume Next
                WB.Navigate(Str2)
                Dim Str4 As Date
                Str4 = Now
                ' Messages are pumped so the browser can load. DateDiff counts whole seconds, so
                ' the wait ends after about 6 to 7 seconds even if the page never completes.
                Do
                    My.Application.DoEvents()
                    If DateDiff(DateInterval.Second, Str4, Now) > 6 Then Exit Do
                    On Error Resume Next
                Loop While WB.IsBusy Or WB.ReadyState <> WebBrowserReadyState.Complete
                On Error Resume Next
                Str = WB.Document.Body.OuterHtml
                ' InStr gives a position, so any match counts as true; only a confirmed logout
                ' page records the logout here.
                If InStr(Str, "Log Out OK") Then
                    SaveSetting("DCDocBatDo", "Default", "LogOutOk", "1")
                    On Error Resume Next
                    Kill(AppPath + "\LogoutOk.dll")
                End If
            Else
                SaveSetting("DCDocBatDo", "Default", "LogOutOk", "1")
                On Error Resume Next
                Kill(AppPath + "\LogoutOk.dll")
            End If
        Else
            e.Cancel = Haslogin
            If Haslogin Then Me.Visible = False
        End If
    End Sub

    Private Sub FLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arr() As String
        Dim DD As Date
        Dim Result As Object
        Dim HasWeb As Boolean
        If PubVer Then ChPub.Checked = True
        LogOutOk = GetSetting("DCDocBatDo", "Default", "LogOutOk", "0") = "1"

        TUser.Text = GetSetting("DCDocBatDo", "Default", "User")
        TPassword.Text = GetSetting("DCDocBatDo", "Default", "Password")
        ' A saved account locks both boxes against editing.
        If TUser.Text <> "" Then
            TUser.Enabled = False
            TPassword.Enabled = False
        End If
        ' TPSum falls back to TotalPrice and is raised to it below, so the charge threshold shown
        ' is never under TotalPrice.
        Sum = CLng(GetSetting("DCDocBatDo", "Default", "TPSum", TotalPrice))

        If (TUser.Text.Trim = "" Or TPassword.Text.Trim = "") And HasRegStr <> "" Then
            ' HasRegStr carries the user and password separated by a carriage return; both are
            ' stored for the next start.
            arr = HasRegStr.Split(vbCr)
            TUser.Text = arr(0)
            TPassword.Text = arr(1)
            SaveSetting("DCDocBatDo", "Default", "User", TUser.Text)
            SaveSetting("DCDocBatDo", "Default", "Password", TPassword.Text)
        End If
        If Sum < TotalPrice Then
            Sum = TotalPrice
        End If
        
        
        BCharge.Text = "充 值【额度>=￥" + CStr(Sum) + "】(&C)"
        HasWeb = mDownloadFile("http://www.vendor-site.example/downs/Info.txt", AppPath + "\Info.txt")
        ' A browser that cannot navigate must not stop the checks below.
        On Error Resume Next
        If HasWeb = False Then
            WB.Navigate("http://" + HostIP + "/downs/Time.php")
        Else
            WB.Navigate("http://www.vendor-site.example/downs/Time.php")
        End If
        Me.Visible = True
        My.Application.DoEvents()
        Dim Last As Date
        Last = Now
        ' Waits for the time page for at most about 4 to 5 seconds.
        Do
            My.Application.DoEvents()
        Loop While (DateDiff(DateInterval.Second, Last, Now) <= 4) AndAlso (WB.IsBusy Or WB.ReadyState <> WebBrowserReadyState.Complete)
        Dim w As String
        Dim W2 As String
        Dim Ok As Boolean
        w = ""
        W2 = ""
        Last = Now
        On Error Resume Next
        ' Polls the page's Date and Time fields until both are filled and differ, or 4 seconds
        ' pass; missing elements leave them empty.
        Do
            w = WB.Document.GetElementById("Date").GetAttribute("value")
            W2 = WB.Document.GetElementById("Time").GetAttribute("value")
            My.Application.DoEvents()
            If (w <> W2 And w <> "" And W2 <> "") Or (DateDiff(DateInterval.Second, Last, Now) > 4) Then Exit Do
        Loop

        ' A failed conversion leaves DD at its default, which the next line replaces with Now, so
        ' CurDate is never earlier than the local clock.
        DD = CDate(w + " " + W2)
        If DD < Now Then DD = Now
        If IsDate(w) Then
            CurDate = DD
        Else
            CurDate = Now
        End If
        ' IligalTry holds when the ban began; a ban lasts 36000 seconds (10 hours). Example: a ban
        ' set 3 hours before CurDate gives 10800, leaving 25200 seconds, shown as 7:00:00.
        Result = GetSetting("DCDocBatDo", "Default", "IligalTry")
        If Result <> "" Then
            Result = CDate(Result)
            Result = DateDiff(DateInterval.Second, CDate(Result), CurDate)
            Ok = True
        End If
        If Ok = False Then
            SaveSetting("DCDocBatDo", "Default", "IligalTry", "")
        Else
            If Result >= 36000 Then
                SaveSetting("DCDocBatDo", "Default", "IligalTry", "")
            Else
                ' Timer1.Tag keeps the remaining seconds for the countdown, and HasBan keeps the
                ' charge button off in TUser_TextChanged.
                Timer1.Tag = 36000 - Result
                Result = Val(Timer1.Tag)
                Result = DateAdd(DateInterval.Second, Result, CDate("00:00:00"))
                LState.Text = "您曾尝试非法充值的次数太多，请端正光明行事，您还需在小黑屋继续面壁还剩余" & Result & "，如需要解封，请QQ技术支持有偿解封！！！"
                BCharge.Enabled = False
                Timer1.Enabled = True
                HasBan = True
            End If
        End If
        If TUser.Text = "testadmin" Then BNReg.Enabled = True
        If BCharge.Enabled Then
            ChQRCode.Enabled = True
        End If
        ' Me.Tag keeps the shortened title for later use.
        If LowVersion Or UseLowMode Then
            Me.Text = Replace(Me.Text, "亿彩Word文档批量高速处理大师", "亿彩文档批量处理大师")
            Me.Tag = Me.Text
        End If

    End Sub

End Class
