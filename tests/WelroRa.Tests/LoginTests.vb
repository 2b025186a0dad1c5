Imports System.IO
Imports WelroRa
Imports Xunit

''' <summary>
''' FLogin as the main window's login button opens it. The vendor's server never answers here, so
''' every login and charge ends in one of the code's own refusals.
''' </summary>
Public Class LoginTests
    Inherits ProgramTest

    ''' <summary>A registered month-card user "u"/"p" whose registration date lies 40 days back.</summary>
    Private Shared Sub RegisteredExpired()
        ' HasRegStr takes the same line layout that the registration writes into ProgramInfos.dll
        ' in RegTests: user, password, a type number, then the price. Here 288 is the month price
        ' that ProgramTest sets.
        HasRegHere = True
        HasRegStr = "u" & vbCrLf & "p" & vbCrLf & "0" & vbCrLf & "288"
        ' A registration date forty days back puts the month card past its month, so login is
        ' refused as expired rather than for a bad user or password.
        MDTPpr = Format(Now.AddDays(-40), "yyyy-MM-dd")
    End Sub

    ''' <summary>Logs in as that user, which is refused with the offer to charge.</summary>
    Private Shared Sub LoginExpired(ByVal F As FLogin)
        ' With a shift of zero, the release date in TV equals the program file's date, so login
        ' gets past the date check. The ten-day test shows that check refusing.
        SetRelease(0)
        F.TUser.Text = "u" : F.TPassword.Text = "p"
        F.BNewReg.PerformClick()
        ' Only this refusal leads to the charge controls. The helpers and tests below rely on
        ' reaching it before they enable or click anything.
        Assert.Equal("登录失败，月卡账户权限过期，请及时充值！", F.LState.Text)
    End Sub

    ''' <summary>
    ''' BNewReg is enabled only while both user and password hold text. A password of one space
    ''' counts as empty, so the check looks past blanks.
    ''' </summary>
    <Fact>
    Public Sub Login_NeedsUserAndPassword()
        OnUi(Sub() InLogin(Sub(F)
                               F.TUser.Text = "" : F.TPassword.Text = "p"
                               Assert.False(F.BNewReg.Enabled)
                               F.TUser.Text = "u" : F.TPassword.Text = " "
                               Assert.False(F.BNewReg.Enabled)
                               F.TPassword.Text = "p"
                               Assert.True(F.BNewReg.Enabled)
                           End Sub))
    End Sub

    ''' <summary>
    ''' With no server answer, login ends in the temporary-fault refusal and BNewReg is enabled
    ''' again, so the user can retry.
    ''' </summary>
    <Fact>
    Public Sub Login_ServerSilent_Refused()
        OnUi(Sub() InLogin(Sub(F)
                               SetRelease(0)
                               F.TUser.Text = "u" : F.TPassword.Text = "p"
                               F.BNewReg.PerformClick()
                               Assert.Equal("状态：登录失败，服务器临时故障(请稍候重试)或用户名不存在(请先注册)！", F.LState.Text)
                               Assert.True(F.BNewReg.Enabled)
                           End Sub))
        ' VLD is read after OnUi returns, when FLogin is closed, so a failed login leaves it False
        ' for the rest of the program.
        Assert.False(VLD)
    End Sub

    ''' <summary>
    ''' A release date ten days away from the program file's date is refused as a program fault
    ''' before any login is tried.
    ''' </summary>
    <Fact>
    Public Sub Login_ProgramFileNotOfReleaseDate_Refused()
        OnUi(Sub() InLogin(Sub(F)
                               SetRelease(10)
                               F.TUser.Text = "u" : F.TPassword.Text = "p"
                               F.BNewReg.PerformClick()
                               Assert.Equal("状态：程序异常，请向作者QQ12345678重新索取升级包！", F.LState.Text)
                           End Sub))
        Assert.False(VLD)
    End Sub

    ''' <summary>
    ''' After the expired-card refusal, the card number box and BChange become enabled, which offers
    ''' both charging and changing the registration type.
    ''' </summary>
    <Fact>
    Public Sub Login_MonthCardExpired_OffersCharge()
        RegisteredExpired()
        OnUi(Sub() InLogin(Sub(F)
                               LoginExpired(F)
                               Assert.True(F.TCardNo.Enabled)
                               Assert.True(F.BChange.Enabled)
                           End Sub))
        Assert.False(VLD)
    End Sub

    <Fact>
    Public Sub Recover_ShowsSavedPassword()
        ' Recovery reads User and Password from the DCDocBatDo/Default settings that ProgramTest
        ' cleared, so only these two values exist.
        SaveSetting("DCDocBatDo", "Default", "User", "u")
        SaveSetting("DCDocBatDo", "Default", "Password", "secret")
        OnUi(Sub() InLogin(Sub(F)
                               F.BRecover.PerformClick()
                               Assert.Equal("状态：找回的密码是：secret", F.LState.Text)
                               ' BRecover is disabled once the password is shown, so it can be
                               ' recovered only once per opening.
                               Assert.False(F.BRecover.Enabled)
                           End Sub))
    End Sub

    <Fact>
    Public Sub Recover_NoSavedPassword_ReportsFailure()
        ' Only the user is saved, not the password, so recovery fails. It reports this in a
        ' message box, collected in Ui.Messages, rather than in LState.
        SaveSetting("DCDocBatDo", "Default", "User", "u")
        OnUi(Sub() InLogin(Sub(F)
                               F.TUser.Text = "u"
                               F.BRecover.PerformClick()
                           End Sub))
        Assert.Contains("密码找回失败，您尚未注册账户，或者网络不畅通！", Ui.Messages)
    End Sub

    <Fact>
    Public Sub ChangeRegistrationType_OpensFReg()
        RegisteredExpired()
        Dim WhileShown As Boolean
        ' FReg would block as a modal dialog. CloseWhenShown closes it on showing so the click
        ' returns, and Finally removes the entry so later tests still see FReg.
        Ui.CloseWhenShown.Add("FReg")
        Try
            OnUi(Sub() InLogin(Sub(F)
                                   LoginExpired(F)
                                   ' The checks run in FReg's Load, while it opens: ChangeReg is
                                   ' set, GrpRegType is enabled and the form is modal. The result
                                   ' is kept in WhileShown because FReg is gone by the assert.
                                   AddHandler Fm.FReg.Load, Sub() WhileShown = ChangeReg AndAlso Fm.FReg.GrpRegType.Enabled AndAlso Fm.FReg.Modal
                                   F.BChange.PerformClick()
                               End Sub))
        Finally
            Ui.CloseWhenShown.Remove("FReg")
        End Try
        Assert.True(WhileShown)
    End Sub

    ''' <summary>Logs in as the expired user and enters a card number, which enables the charge.</summary>
    Private Shared Sub ReadyToCharge(ByVal F As FLogin)
        LoginExpired(F)
        ' A twelve-digit card number is enough to enable BCharge.
        F.TCardNo.Text = "123456789012"
        Assert.True(F.BCharge.Enabled)
    End Sub

    <Fact>
    Public Sub Charge_Unpaid_Refused()
        RegisteredExpired()
        ' An empty detector file in the test's folder is enough to pass the detector check. Its
        ' contents don't matter.
        File.WriteAllText(Path.Combine(Dir, "DCDocBatDoErrDetector.dll"), "")
        OnUi(Sub() InLogin(Sub(F)
                               ReadyToCharge(F)
                               F.BCharge.PerformClick()
                               ' The card is unpaid, so the charge is refused as an illegal charge
                               ' password with four tries left.
                               Assert.Equal("状态：充值失败(非法充值密码)！尝试次数剩余4", F.LState.Text)
                           End Sub))
        Assert.False(VLD)
        ' GetSetting gives "" for a missing key, so this shows that no Chgs record was written.
        Assert.Equal("", GetSetting("DCDocBatDo", "Default", "Chgs"))
    End Sub

    <Fact>
    Public Sub Charge_RefusedWithoutDetectorOrForWrongUserOrPassword()
        RegisteredExpired()
        OnUi(Sub() InLogin(Sub(F)
                               ReadyToCharge(F)
                               ' The checks come in order. Without the detector file the charge is
                               ' refused as a program fault. Once the file exists, user "x" fails
                               ' against the registered "u", and then password "q" fails against
                               ' "p".
                               F.BCharge.PerformClick()
                               Assert.Equal("状态：程序异常，请向作者重新索取升级包！", F.LState.Text)
                               File.WriteAllText(Path.Combine(AppPath, "DCDocBatDoErrDetector.dll"), "")
                               F.TUser.Text = "x"
                               F.BCharge.PerformClick()
                               Assert.Equal("状态：用户名错误，充值失败！", F.LState.Text)
                               F.TUser.Text = "u" : F.TPassword.Text = "q"
                               F.BCharge.PerformClick()
                               Assert.Equal("状态：密码错误，充值失败！", F.LState.Text)
                           End Sub))
        Assert.False(VLD)
    End Sub

    <Fact>
    Public Sub Charge_BannedAfterIllegalTries()
        ' An IligalTry time one hour back counts as a recent ban.
        SaveSetting("DCDocBatDo", "Default", "IligalTry", Format(Now.AddHours(-1), "yyyy-MM-dd HH:mm:ss"))
        RegisteredExpired()
        OnUi(Sub() InLogin(Sub(F)
                               ' The ban is reported as soon as FLogin opens, before any click.
                               ' Afterwards, even a full card number leaves BCharge disabled.
                               Assert.StartsWith("您曾尝试非法充值的次数太多", F.LState.Text)
                               LoginExpired(F)
                               F.TCardNo.Text = "123456789012"
                               Assert.False(F.BCharge.Enabled)
                           End Sub))
    End Sub

    ''' <summary>Logs in as the expired user and ticks the charge by payment screenshot.</summary>
    Private Shared Sub ReadyToChargeByScreenshot(ByVal F As FLogin)
        LoginExpired(F)
        ' Ticking ChQRCode switches to charging by payment screenshot and shows BCmdCharge.
        F.ChQRCode.Checked = True
        Assert.True(F.BCmdCharge.Visible)
    End Sub

    <Fact>
    Public Sub SelfCharge_ScreenshotNotRecognised_Refused()
        RegisteredExpired()
        ' Empty OCR data and library files get past the file-presence check. The test without them
        ' shows the refusal for missing files.
        Directory.CreateDirectory(Path.Combine(Dir, "OCRData"))
        File.WriteAllText(Path.Combine(Dir, "OCRData", "chi-sim.traineddata"), "")
        File.WriteAllText(Path.Combine(Dir, "ByteScout.TextRecognition.dll"), "")
        Dim Shot = Path.Combine(Dir, "shot.png")
        ' A blank 460 by 1000 image holds no recognisable payment text.
        Using B As New Bitmap(460, 1000)
            B.Save(Shot, Imaging.ImageFormat.Png)
        End Using
        ' DialogForm is closed as soon as it is shown, so the charge click returns instead of
        ' waiting on it.
        Ui.CloseWhenShown.Add("DialogForm")
        Try
            OnUi(Sub() InLogin(Sub(F)
                                   ReadyToChargeByScreenshot(F)
                                   ' The path is set on FO beforehand, so the charge uses this
                                   ' screenshot.
                                   F.FO.FileName = Shot
                                   F.BCmdCharge.PerformClick()
                                   Assert.StartsWith("状态：非法扫码支付成功截图！", F.LState.Text)
                                   Assert.EndsWith("自助充值验证失败！请核实合法有效的微信/支付扫码支付成功截图！", F.LState.Text)
                               End Sub))
        Finally
            Ui.CloseWhenShown.Remove("DialogForm")
        End Try
        Assert.False(VLD)
    End Sub

    <Fact>
    Public Sub SelfCharge_WithoutOcrFiles_Refused()
        RegisteredExpired()
        ' Cancel answers the missing-files message. LState then stays as it was, and exactly one
        ' message is raised.
        Ui.Answer = DialogResult.Cancel
        Dim Before As String = Nothing
        OnUi(Sub() InLogin(Sub(F)
                               ReadyToChargeByScreenshot(F)
                               Before = F.LState.Text
                               F.BCmdCharge.PerformClick()
                               Assert.Equal(Before, F.LState.Text)
                           End Sub))
        Assert.StartsWith("本机缺失4个资源文件", Assert.Single(Ui.Messages))
    End Sub
End Class
