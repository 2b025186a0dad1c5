Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The button's Tag records whether recovery is finished: an empty Tag means not yet, and "1"
    ''' means a password was shown and the button was disabled, so any later click only beeps. The
    ''' registry is checked first, and the server page is loaded into WB only when no stored
    ''' credentials are found.
    ''' </summary>
    Private Sub BRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BRecover.Click
        ' MyUser and MyAPP are placeholders that are replaced below before the request is sent.
        Dim TxtCon$ = "http://www.regserver.example/kma/downs/AutoReg/NewReg.php?user=MyUser&pwd=000000&App=MyAPP&pwdback=on"
        If BRecover.Tag = "" Then
            ' If Info.txt cannot be downloaded, the host name in the request is replaced with
            ' HostIP so the query goes straight to that address.
            Dim Ok As Boolean = mDownloadFile("http://www.regserver.example/downs/Info.txt", AppPath & "\Info.txt")
            If Not Ok Then TxtCon = Replace(TxtCon, "www.regserver.example", HostIP)
            ' The registry section DCDocBatDo\Default is shared with the other handlers here,
            ' which read and write User, Password, IligalTry and LogOutOk in it.
            TUser.Text = GetSetting("DCDocBatDo", "Default", "User")
            TPassword.Text = GetSetting("DCDocBatDo", "Default", "Password")
            If TUser.Text <> "" And TPassword.Text <> "" Then
                LState.Text = "状态：找回的密码是：" & TPassword.Text
                BRecover.Enabled = False
                BRecover.Tag = "1"
                Exit Sub
            End If
            ' The user name is required because it is inserted into the query string.
            If TUser.Text.Trim = "" Then MsgBox("请先填写您的账户名！", vbCritical, "消息") : Exit Sub
            TxtCon = Replace(TxtCon, "MyUser", TUser.Text)
            TxtCon = Replace(TxtCon, "MyAPP", "DCDocBatDo")
            WB.Navigate(TxtCon)
            Dim CurTime = Now
            Dim DiffTime
            ' DoEvents pumps messages so the WebBrowser can keep loading while this handler waits.
            ' The wait ends when the page is complete or once DateDiff reports more than 6 whole
            ' seconds.
            Do
                My.Application.DoEvents()
                DiffTime = DateDiff(DateInterval.Second, CurTime, Now)
                If DiffTime > 6 Then Exit Do
            Loop While WB.IsBusy Or WB.ReadyState <> WebBrowserReadyState.Complete
            ' From here to the end of the handler, runtime errors are skipped, including the case
            ' where the page never loaded and Document or Body is Nothing.
            On Error Resume Next
            Dim Content As String = WB.Document.Body.OuterHtml
            ' The password is everything before the last "@@@" in the page HTML. For example,
            ' "…PWD=x@@@" keeps "…PWD=x".
            If InStr(Content, "PWD=") Then
                Dim Pos As Integer = InStrRev(Content, "@@@")
                Content = Strings.Left(Content, Pos - 1)
                LState.Text = "密码找回成功，为" & Content & "，请记录！"
                TPassword.Text = Content
            ElseIf InStr(Content, "PWD=") = 0 Then
                MsgBox("密码找回失败，您尚未注册账户，或者网络不畅通！", vbCritical, "消息")
            ElseIf HasRegStr = "" Then
                MsgBox("密码找回失败，您尚未注册账户！", vbCritical, "消息")
            Else
                Dim ret2() As String = HasRegStr.Split(vbCrLf)
                If ret2(0) <> TUser.Text Then MsgBox("密码找回失败，您指定的该用户不存在！", vbCritical, "消息") : Exit Sub
                LState.Text = "状态：找回的密码是：" & ret2(0)
                TPassword.Text = ret2(0)
                SaveSetting("DCDocBatDo", "Default", "Password", ret2(0))
                BRecover.Enabled = False
                BRecover.Tag = "1"
                Exit Sub
            End If
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' This is the ban countdown. Timer1.Tag holds the remaining seconds, and Val treats an empty
    ''' Tag as 0. Each tick subtracts one second.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Tag = Val(Timer1.Tag) - 1
        Dim Value As Object = Val(Timer1.Tag)
        If Value > 0 Then
            ' The seconds are turned into a time of day for display, so 125 is shown as 00:02:05.
            Value = DateAdd(DateInterval.Second, Value, CDate("00:00:00"))
            LState.Text = "您曾尝试非法充值的次数太多，请端正光明行事，您还需在小黑屋继续面壁还剩余" & Value & "，如需要解封，请QQ技术支持有偿解封！！！"
        Else
            ' When the count reaches zero or below, the stored illegal-try record is cleared, the
            ' timer stops, the ban flag is lifted, and card entry is enabled again.
            SaveSetting("DCDocBatDo", "Default", "IligalTry", "")
            LState.Text = "状态：未登录！"
            Timer1.Enabled = False
            HasBan = False
            TCardNo.Enabled = True
        End If

    End Sub


    Private Sub TCardNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TCardNo.TextChanged
        ' Charging is allowed only with a trimmed card number of at least 12 characters, a
        ' non-blank user name and password, and no active ban.
        BCharge.Enabled = TCardNo.Text.Trim.Length >= 12 And TUser.Text.Trim <> "" And TPassword.Text.Trim <> "" And Not HasBan
    End Sub

    ''' <summary>
    ''' The dialog is opened with ChangeReg set to True. If FReg sets ChangeReg to False, the change
    ''' was confirmed, and the form moves into the charge-required state.
    ''' </summary>
    Private Sub BChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BChange.Click
        Me.Visible = False
        ChangeReg = True
        FReg.GrpRegType.Enabled = True
        FReg.ShowDialog(Me)
        If ChangeReg = False Then
            Dim TFileName = AppPur
            ' Each file step is wrapped in Resume Next. A failed delete, copy or save is skipped
            ' silently, and the steps after it still run.
            On Error Resume Next
            Kill(TFileName)
            On Error Resume Next
            FileCopy(AppPath & "\" & ChOffline.Tag & LPrice.Tag, TFileName)
            ' The Word document loaded from AppPur has its Title cleared and is saved back. It is
            ' then copied over the file it came from.
            Dim A As New Aspose.Words.Document(TFileName)
            A.BuiltInDocumentProperties.Title = ""
            On Error Resume Next
            A.Save(TFileName)
            A = Nothing
            On Error Resume Next
            Kill(AppPath & "\" & ChOffline.Tag & LPrice.Tag)
            On Error Resume Next
            FileCopy(TFileName, AppPath & "\" & ChOffline.Tag & LPrice.Tag)
            BChange.Enabled = False
            NeedCharge = True
            BCharge.Enabled = True
            BNewReg.Enabled = False
            BNewReg.Tag = "c"
            BChange.Enabled = False
            TUser.Enabled = False
            TCardNo.Enabled = True

        End If
        ' ChangeReg is reset whatever the outcome, so the next time the dialog opens it starts
        ' from True again.
        ChangeReg = False
        Me.Visible = True
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Timer2.Tag counts the seconds elapsed since CurDate. With Tag = 90, the label shows
        ' CurDate plus 1:30, after the LNow.Tag prefix.
        Dim CurFileDateTime = DateAdd(DateInterval.Second, Val(Timer2.Tag), CurDate)
        LNow.Text = LNow.Tag & CurFileDateTime.ToString
        Timer2.Tag = Val(Timer2.Tag) + 1
    End Sub

    ''' <summary>
    ''' A middle click lifts the ban. Setting Timer1.Tag to 0 makes the next Timer1 tick go to -1
    ''' and run its unban branch.
    ''' </summary>
    Private Sub BCharge_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BCharge.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            SaveSetting("DCDocBatDo", "Default", "IligalTry", "")
            Timer1.Tag = 0
            LState.Text = "状态：已解封"
        End If
    End Sub

    Private Sub BNReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BNReg.Click
        Me.Visible = False
        ' FReg is shown first and then hidden, because ShowDialog fails on a form that is already
        ' visible. The control settings in between are applied to the created form.
        FReg.Show()
        FReg.TUser.Text = "newuser"
        FReg.TPassword.Enabled = True
        FReg.TUser.Enabled = True
        FReg.BNewReg.Enabled = True
        FReg.GrpRegType.Enabled = False
        FReg.Visible = False
        ' "newuser" is saved before the dialog opens, so that reading it back afterwards still
        ' returns a name if FReg stores nothing.
        SaveSetting("DCDocBatDo", "Default", "User", "newuser")
        FReg.ShowDialog()
        TUser.Text = GetSetting("DCDocBatDo", "Default", "User", "newuser")
        Me.Visible = True

    End Sub

    Private Sub BNewReg_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BNewReg.MouseUp
        ' A middle click clears HasBeenCrk and LogOutOk, and stores "1" under LogOutOk.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            HasBeenCrk = False
            BNewReg.Tag = 1
            LogOutOk = False : BNewReg.Tag = 1
            SaveSetting("DCDocBatDo", "Default", "LogOutOk", "1")
        End If
    End Sub

    Private Sub ChQRCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChQRCode.CheckedChanged
        ' Checking the box is undone with a beep unless charging is enabled, a charge is needed,
        ' or BanRepeat is set. Setting Checked to False fires this handler again, which takes the
        ' shrink branch.
        If Not BCharge.Enabled And Not NeedCharge And Not BanRepeat And ChQRCode.Checked Then
            ChQRCode.Checked = False
            Beep()
        End If

        If ChQRCode.Checked Then
            ' The auto-charge controls are shown only when OsVerNum is 6 or higher.
            BCmdCharge.Visible = OsVerNum >= 6
            LAutoChargTip.Visible = OsVerNum >= 6
            Me.Height = 550
        Else
            Me.Height = 246
        End If

    End Sub

    Private Sub FLogin_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Any resize snaps the height back to the value that matches the checkbox state.
        If ChQRCode.Checked Then
            Me.Height = 550
        Else
            Me.Height = 246
            Beep()

        End If
    End Sub

    Private Sub ChQRCode_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChQRCode.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            BChange.Enabled = True
        End If
    End Sub

    Private Sub Label1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ChNewType.Enabled = True
        End If
    End Sub

    Private Sub ChNewType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChNewType.CheckedChanged
        If ChNewType.Checked Then
            ' After OK, the program info file is replaced, the change dialog is opened directly,
            ' charging is forced on, and the QR panel is checked, which makes its handler enlarge
            ' the form.
            Dim MsgR = MsgBox("确定要更改注册类型(一旦确定修改，之前的注册信息将清除，剩余的有效期将清零，不予兑换折扣)？", vbCritical + vbOKCancel, "警告")
            If MsgR = vbOK Then
                On Error Resume Next
                FileCopy(AppPath & "\" & "InfosProgram.dll", AppPath & "\" & "ProgramInfos.dll")
                BChange.Enabled = True
                BChange_Click(sender, e)
                BCharge.Enabled = True
                NeedCharge = True
                ChQRCode.Checked = True
            Else
                ' Unchecking fires this handler again, and it does nothing while Checked is False.
                ChNewType.Checked = False
            End If
        End If
    End Sub

End Class
