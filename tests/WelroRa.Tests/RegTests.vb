Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports WelroRa
Imports Xunit

''' <summary>
''' FReg as a double-click on the main window's LReg opens it: prices of the registration choices
''' and the registration itself.
''' </summary>
Public Class RegTests
    Inherits ProgramTest

    ''' <summary>
    ''' Each period radio replaces the total rather than adding to it: 288, 688, 998, 6000, and back
    ''' to 288 for RMonth. These are the prices ProgramTest sets.
    ''' </summary>
    <Fact>
    Public Sub Total_FollowsRegistrationType()
        OnUi(Sub() InReg(Sub(F)
                             Assert.Equal("288", F.LTotal.Text)
                             F.RHalf.PerformClick()
                             Assert.Equal("688", F.LTotal.Text)
                             F.RYear.PerformClick()
                             Assert.Equal("998", F.LTotal.Text)
                             F.RLong.PerformClick()
                             Assert.Equal("6000", F.LTotal.Text)
                             F.RMonth.PerformClick()
                             Assert.Equal("288", F.LTotal.Text)
                         End Sub))
    End Sub

    ''' <summary>
    ''' RModel starts at 0. Two ticked Word items give 208, and CmbModel indexes 1, 2 and 3 multiply
    ''' it: 208 × 2.5 = 520, 208 × 3.5 = 728 and 208 × 10 = 2080.
    ''' </summary>
    <Fact>
    Public Sub Total_SumsChosenFeatures_TimesModel()
        OnUi(Sub() InReg(Sub(F)
                             F.RModel.PerformClick()
                             Assert.Equal("0", F.LTotal.Text)
                             F.ChWord.Checked = True
                             F.ChListWord.SetItemChecked(0, True)
                             F.ChListWord.SetItemChecked(1, True)
                             F.ChListWord.SelectedIndex = 1
                             Assert.Equal("208", F.LTotal.Text)
                             F.CmbModel.SelectedIndex = 1
                             Assert.Equal("520", F.LTotal.Text)
                             F.CmbModel.SelectedIndex = 2
                             Assert.Equal("728", F.LTotal.Text)
                             F.CmbModel.SelectedIndex = 3
                             Assert.Equal("2080", F.LTotal.Text)
                         End Sub))
    End Sub

    <Fact>
    Public Sub LowVersion_AsksFirst_ThenReportsOfficeMissing()
        OnUi(Sub() InReg(Sub(F)
                             ' Answering No to the low-version question unticks ChLowVer again and
                             ' keeps 288. Answering Yes keeps the tick and the month price drops
                             ' to 58.
                             Ui.Answer = DialogResult.No
                             F.ChLowVer.Checked = True
                             Assert.False(F.ChLowVer.Checked)
                             Assert.Equal("288", F.LTotal.Text)
                             Ui.Answer = DialogResult.Yes
                             F.ChLowVer.Checked = True
                             Assert.True(F.ChLowVer.Checked)
                             Assert.Equal("58", F.LTotal.Text)
                         End Sub))
        Dim Ask = "确定注册低速版（只有Office Word、PPT、Excel类型存在高低速版本之分）？"
        ' Take(3) fixes the order: the question twice, and only after the Yes the message that
        ' Office Word is not installed.
        Assert.Equal({Ask, Ask, "本机未安装Microsoft Office Word支持应用程序,相关功能将不可使用，请自行先安装！"}, Ui.Messages.Take(3))
    End Sub

    <Fact>
    Public Sub PublicVersion_AskedFirst_ThenOwnPrices()
        OnUi(Sub() InReg(Sub(F)
                             ' The public version is also asked first, and No undoes the tick.
                             ' With Yes it has its own prices, 38, 128 and 268, and disables
                             ' RModel and ChAny.
                             Ui.Answer = DialogResult.No
                             F.ChCommon.Checked = True
                             Assert.False(F.ChCommon.Checked)
                             Assert.Equal("288", F.LTotal.Text)
                             Ui.Answer = DialogResult.Yes
                             F.ChCommon.Checked = True
                             Assert.Equal("38", F.LTotal.Text)
                             Assert.False(F.RModel.Enabled)
                             Assert.False(F.ChAny.Enabled)
                             F.RHalf.PerformClick()
                             Assert.Equal("128", F.LTotal.Text)
                             F.RYear.PerformClick()
                             Assert.Equal("268", F.LTotal.Text)
                         End Sub))
    End Sub

    <Fact>
    Public Sub MultiMachine_AddsHalfPerExtraMachine()
        ' Each machine beyond the first adds half the year price. Three machines give 998 + 2 ×
        ' 499 = 1996, two give 998 + 499 = 1497, and unticking ChAny returns 998.
        OnUi(Sub() InReg(Sub(F)
                             F.RYear.PerformClick()
                             F.ChAny.Checked = True
                             Assert.True(F.NNum.Enabled)
                             F.NNum.Value = 3
                             Assert.Equal("1996", F.LTotal.Text)
                             F.NNum.Value = 2
                             Assert.Equal("1497", F.LTotal.Text)
                             F.ChAny.Checked = False
                             Assert.Equal("998", F.LTotal.Text)
                         End Sub))
    End Sub

    <Fact>
    Public Sub Register_WritesProgramInfosAndSettings_ThenOpensLogin()
        Dim LoginShown As Boolean
        ' Yes answers the confirmation. FLogin is closed as soon as it is shown, and LoginShown
        ' records that registration ended by opening it.
        Ui.Answer = DialogResult.Yes
        Ui.CloseWhenShown.Add("FLogin")
        Try
            OnUi(Sub()
                     AddHandler Fm.FLogin.Shown, Sub() LoginShown = True
                     InReg(Sub(F)
                               F.TUser.Text = "alice" : F.TPassword.Text = "pw1"
                               F.RYear.PerformClick()
                               F.ChAny.Checked = True
                               F.BNewReg.PerformClick()
                           End Sub)
                 End Sub)
        Finally
            Ui.CloseWhenShown.Remove("FLogin")
        End Try
        Assert.True(LoginShown)
        Assert.StartsWith("确定已经选择好注册的类别或功能", Ui.Messages(0))
        Assert.Contains("注册信息已成功更新！", Ui.Messages)
        ' ProgramInfos.dll is a Word package. Description starts with user, password, 2 for the
        ' year type and 998. Keywords and Company are "0", and Title holds today's date.
        Using S = File.OpenRead(Path.Combine(Dir, "ProgramInfos.dll")), D = WordprocessingDocument.Open(S, False)
            Assert.StartsWith("alice" & vbCrLf & "pw1" & vbCrLf & "2" & vbCrLf & "998" & vbCrLf, D.PackageProperties.Description)
            Assert.Equal("0", D.PackageProperties.Keywords)
            Assert.Equal("0", D.ExtendedFilePropertiesPart.Properties.Company.Text)
            Assert.Equal(Format(Now, "yyyy-MM-dd"), D.PackageProperties.Title)
        End Using
        ' The same user, password and total are also saved to the settings, under User, Password
        ' and TPSum.
        Assert.Equal({"alice", "pw1", "998"}, {"User", "Password", "TPSum"}.Select(Function(K) GetSetting("DCDocBatDo", "Default", K)))
    End Sub

    <Fact>
    Public Sub Register_RefusedWhenDeclinedOrTamperedOrNoFeature()
        ' The file's bytes are kept to show afterwards that no refused case rewrote it.
        Dim Infos = Path.Combine(Dir, "ProgramInfos.dll"), Before = File.ReadAllBytes(Infos)
        OnUi(Sub() InReg(Sub(F)
                             ' Three refusals follow: the confirmation declined, HasBeenCrk set,
                             ' and RModel with its only feature ticked and unticked again.
                             Ui.Answer = DialogResult.No
                             F.BNewReg.PerformClick()
                             Ui.Answer = DialogResult.Yes
                             HasBeenCrk = True
                             F.BNewReg.PerformClick()
                             Assert.Equal("程序异常，请向作者QQ10000001/微信13900000000重新索取升级包！", Ui.Messages.Last())
                             HasBeenCrk = False
                             F.RModel.PerformClick()
                             F.ChWord.Checked = True
                             F.ChWord.Checked = False
                             F.BNewReg.PerformClick()
                             Assert.Equal("您尚未选择要注册的功能模块！", Ui.Messages.Last())
                         End Sub))
        ' The three clicks leave five messages in all. The unchanged file and the empty User
        ' setting show that nothing was registered.
        Assert.Equal(5, Ui.Messages.Count)
        Assert.Equal(Before, File.ReadAllBytes(Infos))
        Assert.Equal("", GetSetting("DCDocBatDo", "Default", "User"))
    End Sub
End Class
