Imports System.Net
Imports System.IO

Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the login button. It takes one of three paths: it redeems a pasted force-logout
    ''' code, asks the online account service, or checks the locally stored registration text. It
    ''' then sets the licence flags (VLD, VIPVld, MyLeftDays and the per-format permission arrays)
    ''' and the state of the form's controls. The labels TabChg and NeedChg are GoTo targets for the
    ''' shared tail that finishes the form's state.
    ''' </summary>
    Private Sub BNewReg_Click(sender As System.Object, e As System.EventArgs) Handles BNewReg.Click
        Dim mdLogMDT, VDate As Date
        Dim BuyDate, RegT As Integer
        ' haslogout is True whenever the saved LogOutOk setting is anything other than "1",
        ' including the empty default.
        Dim haslogout As Boolean = GetSetting("DCDocBatDo", "Default", "LogOutOk", "") <> "1"
        ' Dir returns an empty string when nothing matches, so HaveOutDll is True exactly when
        ' LogoutOk.dll is absent from the application folder; this decides below whether a banned
        ' repeat login stops the user or is let through.
        Dim HaveOutDll As Boolean = Dir(AppPath & "\LogoutOk.dll", vbNormal) = ""
        Dim AutoPath, MulLogCode, LeftDayStr As String
        LeftDayStr = ""

        ' For PubVer builds the executable's file timestamp is compared with PubRegDate; a build
        ' more than one day newer than the registration puts the form into paid-update mode, and
        ' the handler returns before any login attempt.
        If PubVer Then
            Dim PubStartDate As Date = FileDateTime(Application.ExecutablePath)

            ' DateDiff by day counts calendar-day boundaries from PubRegDate to PubStartDate: an
            ' executable dated two days after registration gives 2, which is > 1 and blocks, while
            ' one dated the next day gives 1 and passes.
            If DateDiff(DateInterval.Day, PubRegDate, PubStartDate) > 1 Then
                LState.Text = "状态：大众版，请勿越权使用比您注册时的更高更新的版本！如需使用更新的版本，需有偿更新(￥10/次)！"
                ' Sum is set to 10, the same amount quoted in the status text and in the charge
                ' button caption.
                Sum = 10
                BCmdCharge.Text = "扫码支付成功后我想自助更新..."
                BCharge.Text = "充   值【额度>=￥10】(&C)"
                ChQRCode.Checked = True
                If OsVerNum >= 6 Then BCmdCharge.Visible = True
                BNewReg.Enabled = False
                Beep()

                ' UpMode marks the form as being in update-purchase mode, and BChange and TCardNo
                ' are re-enabled so the user can act on it.
                UpMode = True

                BChange.Enabled = True
                TCardNo.Enabled = True
                Return
            End If
        End If

        ' A card field still holding the prompt text, which contains the currency sign, is cleared
        ' so the prompt is not taken as a code.
        If InStr(TCardNo.Text, "￥") <> 0 Then TCardNo.Text = ""
        TCardNo.Enabled = False

        ' In network mode an 8-character card entry is treated as a force-logout code; this branch
        ' always returns, so no normal login happens in the same click.
        If TCardNo.Text.Length = 8 And NetRegMode Then
            Dim StrCode, LogOutCard, HostBack, ChkUrl, InfoPath As String
            Dim i As Integer
            Dim LogOutOK, LogOutVurlOk As Boolean
            Dim TBegin As Date

            StrCode = ""

            ' The code is reversed character by character and then formatted as year-month-day:
            ' "abcdefgh" becomes "hgfedcba", then "hgfe-dc-ba".
            For i = 8 To 1 Step -1
                StrCode = StrCode & Mid(TCardNo.Text, i, 1)
            Next

            LogOutCard = Mid(StrCode, 1, 4) + "-" + Mid(StrCode, 5, 2) + "-" + Mid(StrCode, 7, 2)

            ' Only a code whose decoded date equals today's date sends the server logout request;
            ' any other date ends with the invalid-code message.
            If CDate(LogOutCard) = Now.Date Then
                ChkUrl = "http://www.vendor.example/kma/downs/AutoReg/Loginout.php?user=" & TUser.Text.Trim & "&pwd=" & TPassword.Text.Trim & "&CodeBuy=0000000&Login=on&LoginOut=on&App=DCDocBatDo&Mul=1&YearCode=&CJQBB=NULL"

                ' Downloading Info.txt works as a reachability test for the vendor host name; if
                ' it fails, the host name in the request is replaced by HostIP.
                LogOutVurlOk = mDownloadFile("http://www.vendor.example/downs/Info.txt", AppPath & "\Info.txt")
                If Not LogOutVurlOk Then ChkUrl = Replace(ChkUrl, "www.vendor.example", HostIP)
                ' From here on, runtime errors are skipped. A failed navigation or a missing
                ' document just leaves HostBack unset, and InStr then finds no match.
                On Error Resume Next
                WB.Navigate(ChkUrl)

                TBegin = Now

                ' Pumps the message loop while the WebBrowser loads, giving up after about six
                ' seconds (more than 6 seconds by DateDiff) even if the page is not complete.
                Do
                    Application.DoEvents()
                    If DateDiff(DateInterval.Second, TBegin, Now) > 6 Then Exit Do
                    On Error Resume Next
                Loop While WB.IsBusy Or WB.ReadyState <> WebBrowserReadyState.Complete

                On Error Resume Next
                HostBack = WB.Document.Body.OuterHtml

                ' The "Log Out OK" text in the reply marks success. On success LogOutOk is saved
                ' as "1", the repeat-login ban flag is cleared and the card controls are reset.
                If InStr(HostBack, "Log Out OK") <> 0 Then
                    SaveSetting("DCDocBatDo", "Default", "LogOutOk", "1")
                    LState.Text = "本账号共享强制注销成功！可正常登录了。"
                    BanRepeat = False
                    TCardNo.Enabled = False
                    TCardNo.Text = ""
                    ChQRCode.Checked = False
                    ChQRCode.Enabled = False
                    haslogout = True
                Else
                    TCardNo.Text = ""
                    LState.Text = "本账号共享强制注销失败，请稍候重试；如需帮助，请联系QQ12345678人工注销。"
                End If
            Else
                TCardNo.Text = ""
                LState.Text = "本账号共享强制注销失败（非法注销码）；如需帮助，请联系QQ12345678人工注销。"
            End If
            Return
        End If

        ' TimeLeft is reused below, first as a character position and then as a day difference.
        Dim TimeLeft As Integer = 0
        Dim MdtOk As Boolean

        ' Errors stay suppressed for the rest of the procedure, so CDate on an empty or malformed
        ' MDTPpr leaves mdLogMDT at its default instead of aborting.
        On Error Resume Next
        mdLogMDT = CDate(MDTPpr)

        ' An empty MDTPpr forces network registration mode and reloads MDTPpr from the saved
        ' settings.
        If MDTPpr = "" Then
            MdtOk = True
            NetRegMode = True
            MDTPpr = GetSetting("DCDocBatDo", "Default", "MDTPpr", "")
        End If

        Dim strSrcUrl As String

        ' Template request whose MyUser, MyPWD, MyAPP and MyCodes placeholders are filled in
        ' further down.
        strSrcUrl = " http://www.vendor.example/kma/downs/AutoReg/Loginout.php?user=MyUser&pwd=MyPWD&CodeBuy=MyCodes&Login=on&LoginOut=&App=MyAPP&Mul=1&YearCode=&CJQBB=NULL"

        Dim ProTime, ProDate, OSProStr() As String
        Dim ProDts As Date
        Dim ProgDateStr As String
        Dim VurlOk As Boolean

        ' Same reachability test as in the logout branch: if it fails, the host name is swapped
        ' for HostIP.
        VurlOk = mDownloadFile("http://www.vendor.example/downs/Info.txt", AppPath & "\Info.txt")
        If Not VurlOk Then strSrcUrl = Replace(strSrcUrl, "www.vendor.example", HostIP)

        ' The executable's timestamp is turned into text in the current culture's date-time
        ' format; the part before the last space is taken as the date.
        ProgDateStr = FileDateTime(Application.ExecutablePath).ToString

        ' Form1.TV.Text must hold at least two "|"-separated fields; the second is parsed as a
        ' reference date.
        ProTime = Form1.TV.Text
        OSProStr = Split(ProTime, "|")
        ProTime = OSProStr(1)
        ' InStrRev finds the last space, so for text laid out as "<date> <time>" the Left call
        ' keeps only "<date>".
        TimeLeft = InStrRev(ProgDateStr, " ")
        ProDate = Strings.Left(ProgDateStr, TimeLeft - 1)

        ProDts = CDate(ProDate)
        VDate = CDate(ProTime)
        ' HasBeenCrk is set when the executable date and the reference date are three or more days
        ' apart in either direction: a difference of 2 or -2 passes, while 3 or -3 sets the flag.
        TimeLeft = DateDiff(DateInterval.Day, ProDts, VDate)

        If (ProDts <> VDate) And Math.Abs(TimeLeft) >= 3 Then
            HasBeenCrk = True
        Else
            HasBeenCrk = False
        End If

        ' While HasBeenCrk is set, login is refused unless BNewReg.Tag holds a non-zero number;
        ' Val gives 0 for an empty or non-numeric tag.
        If HasBeenCrk And Val(BNewReg.Tag) = 0 Then
            LState.Text = "状态：程序异常，请向作者QQ12345678重新索取升级包！"
            Beep()
            GoTo TabChg
        End If

        ' Network login path, taken when there is no stored MDTPpr but a local registration string
        ' exists, or when network mode is on.
        If (MDTPpr = "" And HasRegStr <> "") Or NetRegMode Then
            Dim LoginHost, RepeatToChk, InfoPath As String

            LoginHost = ""

            If NetRegMode Then
                Dim LogOutUrl As String

                ' LogOutOpsStr keeps a logout request built from the same credentials, ready for a
                ' later server-side logout.
                LogOutOpsStr = "http://www.vendor.example/kma/downs/AutoReg/Loginout.php?user=" & TUser.Text.Trim & "&pwd=" & TPassword.Text.Trim & "&CodeBuy=0000000&Login=on&LoginOut=on&App=DCDocBatDo&Mul=1&YearCode=&CJQBB=NULL"

                ' Fills the template with the typed user name and password, the application name
                ' and a fixed purchase code.
                RepeatToChk = Replace(strSrcUrl, "MyUser", TUser.Text.Trim)
                RepeatToChk = Replace(RepeatToChk, "MyPWD", TPassword.Text.Trim)
                RepeatToChk = Replace(RepeatToChk, "MyAPP", "DCDocBatDo")
                RepeatToChk = Replace(RepeatToChk, "MyCodes", "0000000000000000")

                Dim Trys As Integer

                ' Up to six attempts: each one resets the browser to about:blank, navigates to the
                ' login request, waits up to about six seconds, and the loop stops as soon as the
                ' page body is non-empty.
                For Trys = 0 To 5
                    WB.Navigate("about:blank")
                    Application.DoEvents()
                    WB.Visible = True
                    WB.Navigate(RepeatToChk)

                    Application.DoEvents()

                    Dim TORs As Date
                    TORs = Now()
                    Do
                        Application.DoEvents()
                    Loop While DateDiff(DateInterval.Second, TORs, Now) <= 6 AndAlso (WB.IsBusy Or WB.ReadyState <> WebBrowserReadyState.Complete)

                    ' If the document is not ready, the read fails silently under Resume Next and
                    ' LoginHost keeps its previous value.
                    LoginHost = WB.Document.Body.OuterHtml
                    Application.DoEvents()
                    If LoginHost <> "" Then Exit For
                Next

                ' When the embedded browser shows its own site-not-found page, the same request is
                ' fetched directly with HttpWebRequest, and the raw response replaces the page
                ' HTML.
                If InStr(LoginHost, "没有找到站点") <> 0 Then
                    Dim request As HttpWebRequest = WebRequest.Create(RepeatToChk)

                    request.Method = "GET"

                    Dim response As HttpWebResponse = request.GetResponse()
                    Dim reader As StreamReader = New StreamReader(response.GetResponseStream())
                    Dim inForm As String = reader.ReadToEnd
                    LoginHost = inForm
                    reader.Close()
                End If

                ' Normalises the reply before parsing by stripping encoded ampersands, body tags,
                ' spaces, line breaks and BR tags, so markers such as "Begin=" and "UsedN=" can be
                ' found as unbroken text.
                LoginHost = Replace(LoginHost, "&amp;", "")
                LoginHost = Replace(LoginHost, "<body>", "", 1, , CompareMethod.Text)
                LoginHost = Replace(LoginHost, "</body>", "", 1, , CompareMethod.Text)
                LoginHost = Replace(LoginHost, " ", "")
                LoginHost = Replace(LoginHost, vbCr, "")
                LoginHost = Replace(LoginHost, vbCrLf, "")
                LoginHost = Replace(LoginHost, vbCrLf, "")
                LoginHost = Replace(LoginHost, "<BR>", "", 1, , CompareMethod.Text)
                Dim EndSym, BeginSym, RegMDT As Integer
                Dim OKs

                ' The start date is the text between "Begin=" and the first "@": for
                ' "...Begin=XYZ@..." Mid returns "XYZ". If a marker is missing, the Mid call
                ' fails, the error is skipped and OKs stays unset.
                EndSym = InStr(LoginHost, "@")
                BeginSym = InStr(LoginHost, "Begin=")
                OKs = Mid(LoginHost, BeginSym + 6, EndSym - BeginSym - 6)

                ' A parsable date becomes the registration start; otherwise mdLogMDT is set to
                ' today unless it already holds today's date.
                If IsDate(OKs) Then
                    mdLogMDT = CDate(OKs)
                Else
                    If mdLogMDT.Date <> Now.Date Then mdLogMDT = Now.Date
                End If

                ' The chosen start date goes into LogRegDate, is saved as the MDTPpr setting and
                ' is copied into the MDTPpr variable.
                LogRegDate = mdLogMDT
                SaveSetting("DCDocBatDo", "Default", "MDTPpr", mdLogMDT)
                MDTPpr = mdLogMDT

                ' Reply markers are tested in order, and the first match decides: activation
                ' needed, unknown user, repeat login banned, a non-empty BNewReg.Tag (no action),
                ' a valid "Begin=" reply, or a generic failure.
                If InStr(LoginHost, "Need Activate") <> 0 Then
                    LState.Text = "状态：账户尚未激活，请先充值激活！"
                    NeedCharge = True
                    ChQRCode.Enabled = True
                    ChQRCode.Checked = True
                    GoTo NeedChg
                ElseIf InStr(LoginHost, "Username not existed") <> 0 Then
                    LState.Text = "状态：登录失败，用户名或密码错误！"
                    BNewReg.Enabled = True
                    Return
                ElseIf InStr(LoginHost, "Repeated Login Banned") > 0 And NetRegMode Then
                    Haslogin = True
                    BanRepeat = True

                    ' When LogoutOk.dll is absent, a banned repeat login stops here and the card
                    ' field opens for a logout code. When the file is present, the ban flag is
                    ' cleared, the file is deleted and processing goes on as a login.
                    If HaveOutDll Then
                        LState.Text = "状态：登录失败，禁止重复登录，请先从已登录的电脑上先注销！"
                        BNewReg.Enabled = True
                        ChQRCode.Checked = True
                        TCardNo.Text = "在此粘贴账号共享注销码(￥20/次)"
                        TCardNo.Enabled = True
                        Return
                    Else
                        BanRepeat = False
                        GetSetting("DCDocBatDo", "Default", "LogOutOk", "1")
                        On Error Resume Next
                        Kill(AppPath & "\LogoutOk.dll")
                    End If

                ElseIf BNewReg.Tag <> "" Then
                ElseIf InStr(LoginHost, "Begin=") <> 0 Then   ' OK Login&Password and NetReg Valid
                    Haslogin = True
                    HasLoginOk = True
                    LogOutOpsStr = "http://www.vendor.example/kma/downs/AutoReg/Loginout.php?user=" & TUser.Text.Trim & "&pwd=" & TPassword.Text.Trim & "&CodeBuy=0000000&Login=on&LoginOut=on&App=DCDocBatDo&Mul=1&YearCode=&CJQBB=NULL"
                    ' "UsedN=" is followed by the current login count and ends at "**":
                    ' "UsedN=3**" produces a suffix with the count 3, shown after the success
                    ' message.
                    RegMDT = InStr(LoginHost, "UsedN=")
                    If RegMDT <> 0 Then
                        LeftDayStr = Mid(LoginHost, RegMDT + 6)
                        RegMDT = InStr(LeftDayStr, "**")
                        LeftDayStr = "   已登录数：" & Strings.Left(LeftDayStr, RegMDT - 1)
                    End If
                Else
                    LState.Text = "状态：登录失败，服务器临时故障(请稍候重试)或用户名不存在(请先注册)！"
                    BNewReg.Enabled = True
                    Beep()
                    Return
                End If
ChkReg:
            Else
                ' With network mode off in this branch, only the local registration string exists
                ' and there is no MDTPpr, so the account is treated as not yet activated.
                LState.Text = "状态：账户尚未激活，请先充值激活！"
                NeedCharge = True
                ChQRCode.Enabled = True
                ChQRCode.Checked = True
                GoTo TabChg
            End If
        ElseIf Not HasRegHere Then
            LState.Text = "状态：尚未注册用户，登录失败！" & vbCrLf & "请关闭本窗体，返回主界面，双击升级会员标签先注册！"
            MsgBox("尚未注册用户，登录失败！" & vbCrLf & "请关闭本窗体，返回主界面，双击升级会员标签先注册！", MsgBoxStyle.Critical, "消息")
            Form1.LReg.Enabled = True
            Me.Visible = False
            FReg.ShowDialog()
            If HasRegHere Then
                Form1.LReg.Enabled = True
            Else
NeedIns:
            End If
            GoTo TabChg
        Else
            If BNewReg.Tag Is Nothing Then GoTo ChkReg
            ' A tag of "c" means the registration type was changed, so login is blocked with a
            ' charge prompt; any other tag falls through to the local registration check.
            Select Case BNewReg.Tag.ToString
                Case "c"
                    LState.Text = "状态：已更换注册类型，请先充值激活！"
                    NeedCharge = True
                    ChQRCode.Enabled = True
                    ChQRCode.Checked = True
                    GoTo TabChg
                Case Else
            End Select
        End If

        On Error Resume Next

        ' Copies ProgramInfos.dll to LogoutOk.dll; whether that file exists is what HaveOutDll
        ' tests at the next login.
        FileCopy(AppPath & "\ProgramInfos.dll", AppPath & "\LogoutOk.dll")

        Dim RegInfo() As String
        Dim CountVar, LocalRow, TimeDif, RegRow As Integer

        ' HasRegStr is a record with one field per line: blank lines are dropped and the rest are
        ' rebuilt with CrLf endings. Splitting on Chr(13) leaves a line feed in front of every
        ' element after the first, which is why the fields are trimmed before comparison.
        RegInfo = HasRegStr.Split(Chr(13))
        CountVar = RegInfo.GetUpperBound(0)

        HasRegStr = ""

        For LocalRow = 0 To CountVar
            If RegInfo(LocalRow).Trim <> "" Then HasRegStr = HasRegStr & RegInfo(LocalRow).Trim & vbCrLf
        Next

        RegInfo = HasRegStr.Split(Chr(13))
        ' RegT comes from field 2. By the messages below, 0 is monthly, 1 half-year, 2 yearly and
        ' 3 unlimited; 4 is decided later by CustRegType.
        RegT = CInt(RegInfo(2))

        ' Login fails unless the user name matches field 0 and the password matches either field 1
        ' or field 2.
        If TUser.Text.Trim <> RegInfo(0).Trim Or ((TPassword.Text.Trim <> RegInfo(1).Trim) And (TPassword.Text.Trim <> RegInfo(2).Trim)) Then
            LState.Text = "用户名或者密码错误，登录失败！"
            Exit Sub
        Else
            ' Presets every Word-list permission: each item is granted unless RegT is 4.
            For LocalRow = 0 To Form1.ChListWord.Items.Count - 1
                If RegT <> 4 Then
                    RegWordList(LocalRow) = True
                Else
                    RegWordList(LocalRow) = False
                End If
            Next
        End If

        ' The start date, RegT and CustRegType are saved before the validity check, so they are
        ' stored even when the result is expired.
        LogRegDate = mdLogMDT
        SaveSetting("DCDocBatDo", "Default", "LogReg", LogRegDate)

        SaveSetting("DCDocBatDo", "Default", "RegT", RegT)
        SaveSetting("DCDocBatDo", "Default", "CustRegType", CustRegType)
        Select Case RegT
            Case 0
                ' Monthly card: the days left are 30 minus the days elapsed since the start, so 10
                ' elapsed leaves 20 and 30 or more counts as expired. Under BanRepeat the days are
                ' still reported, but VLD is not set.
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now)

                If BuyDate >= 30 Then
                    LState.Text = "登录失败，月卡账户权限过期，请及时充值！"
                    NeedCharge = True
                    GoTo TabChg
                End If
                BuyDate = 30 - BuyDate
                If BanRepeat Then
                    LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                    ChQRCode.Checked = True
                Else
                    LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                    MyLeftDays = BuyDate
                    VLD = True
                    VIPVld = True
                End If
                GoTo TabChg

            Case 1
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now)
                ' Half-year card allows 183 days: 100 elapsed leaves 83.
                If BuyDate >= 183 Then
                    LState.Text = "登录失败，半年卡账户权限过期，请及时充值！"
                    NeedCharge = True
                    GoTo TabChg
                End If
                BuyDate = 183 - BuyDate
                If BanRepeat Then
                    LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                    ChQRCode.Checked = True
                Else
                    LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                    MyLeftDays = BuyDate
                    VLD = True
                    VIPVld = True
                End If
                GoTo TabChg

            Case 2
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now.Date)
                ' Yearly card allows 366 days, counted against today's date: 365 elapsed leaves 1.
                If BuyDate >= 366 Then
                    LState.Text = "登录失败，年卡账户权限过期，请及时充值！"
                    NeedCharge = True
                    GoTo TabChg
                End If
                BuyDate = 366 - BuyDate
                If BanRepeat Then
                    LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                    ChQRCode.Checked = True
                Else
                    LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                    MyLeftDays = BuyDate
                    VLD = True
                    VIPVld = True
                End If
                GoTo TabChg

            Case 3
                ' Unlimited type: no date check, and MyLeftDays gets a fixed large value.
                If BanRepeat Then
                    LState.Text = "登录失败(账号登录最大数已满)，还剩999999999天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                    ChQRCode.Checked = True
                Else
                    LState.Text = "登录成功，还剩99999999天！" & LeftDayStr
                    MyLeftDays = 99999999
                    VLD = True
                    VIPVld = True
                End If
                GoTo TabChg

            ' Type 4 leaves this Select and is decided by CustRegType below; any other unknown
            ' value skips licensing by jumping to TabChg.
            Case 4

            Case Else
                GoTo TabChg
        End Select

        ' Same day arithmetic as above, keyed on CustRegType, but each case goes on to the
        ' permission setup instead of jumping to TabChg.
        Select Case CustRegType
            Case 0
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now)
                If BuyDate >= 30 Then
                    LState.Text = "登录失败，月卡账户权限过期，请及时充值！"
                    NeedCharge = True
                Else
                    BuyDate = 30 - BuyDate
                    If BanRepeat Then
                        LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                        ChQRCode.Checked = True
                    Else
                        LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                        MyLeftDays = BuyDate
                        VLD = True
                        VIPVld = True
                    End If
                End If
            Case 1
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now)
                If BuyDate >= 183 Then
                    LState.Text = "登录失败，半年卡账户权限过期，请及时充值！"
                    NeedCharge = True
                Else
                    BuyDate = 183 - BuyDate
                    If BanRepeat Then
                        LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                        ChQRCode.Checked = True
                    Else
                        LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                        MyLeftDays = BuyDate
                        VLD = True
                        VIPVld = True
                    End If
                End If

            Case 2
                BuyDate = DateDiff(DateInterval.Day, mdLogMDT, Now)
                If BuyDate >= 366 Then
                    LState.Text = "登录失败，年卡账户权限过期，请及时充值！"
                    NeedCharge = True
                Else
                    BuyDate = 366 - BuyDate
                    If BanRepeat Then
                        LState.Text = "登录失败(账号登录最大数已满)，还剩" & BuyDate & "天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                        ChQRCode.Checked = True
                    Else
                        LState.Text = "登录成功，还剩" & BuyDate & "天！" & LeftDayStr
                        MyLeftDays = BuyDate
                        VLD = True
                        VIPVld = True
                    End If

                End If

            Case 3
                If BanRepeat Then
                    LState.Text = "登录失败(账号登录最大数已满)，还剩999999999天！" & vbCrLf & "如果误判，稍后请再次单击登录按钮再尝试。"
                    ChQRCode.Checked = True
                Else
                    LState.Text = "登录成功，还剩99999999天！" & LeftDayStr
                    MyLeftDays = 99999999
                    VLD = True
                    VIPVld = True
                End If

            Case Else
        End Select

        ' After a valid licence, fields 4 to 12 fill the per-format permission arrays: "all|#"
        ' grants every item, "all|@" denies every item, and otherwise the "|"-separated entries
        ' are assigned item by item by implicit Boolean conversion. Each loop runs to the matching
        ' Form1 list's item count, so a field needs at least that many entries.
        If VLD Then
            Dim AllRegPPT() As String

            Abrt = False

            AllRegPPT = RegInfo(4).Split("|")

            If RegInfo(4) = "all|#" Or RegInfo(4) = "all|@" Then
                For RegRow = 0 To Form1.ChListWord.Items.Count - 1
                    If RegInfo(4) = "all|#" Then
                        RegWordList(RegRow) = True
                    Else
                        RegWordList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListWord.Items.Count - 1
                    RegWordList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
            'PPT
            AllRegPPT = RegInfo(5).Split("|")

            If RegInfo(5) = "all|#" Or RegInfo(5) = "all|@" Then
                For RegRow = 0 To Form1.ChListPPT.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegPPTList(RegRow) = True
                    Else
                        RegPPTList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListPPT.Items.Count - 1
                    RegPPTList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
            'Pdf
            AllRegPPT = RegInfo(6).Split("|")

            If RegInfo(6) = "all|#" Or RegInfo(6) = "all|@" Then
                For RegRow = 0 To Form1.ChListPdf.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegPdfList(RegRow) = True
                    Else
                        RegPdfList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListPdf.Items.Count - 1
                    RegPdfList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
            'txT
            AllRegPPT = RegInfo(7).Split("|")

            If RegInfo(7) = "all|#" Or RegInfo(7) = "all|@" Then
                For RegRow = 0 To Form1.ChListTxT.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegTxtList(RegRow) = True
                    Else
                        RegTxtList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListTxT.Items.Count - 1
                    RegTxtList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
            'Excel
            AllRegPPT = RegInfo(8).Split("|")

            If RegInfo(8) = "all|#" Or RegInfo(8) = "all|@" Then
                For RegRow = 0 To Form1.ChListXls.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegExcelList(RegRow) = True
                    Else
                        RegExcelList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListXls.Items.Count - 1
                    RegExcelList(RegRow) = AllRegPPT(RegRow)
                Next
            End If

            'CAD
            AllRegPPT = RegInfo(9).Split("|")

            If RegInfo(9) = "all|#" Or RegInfo(9) = "all|@" Then
                For RegRow = 0 To Form1.ChListCAD.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegCADList(RegRow) = True
                    Else
                        RegCADList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListCAD.Items.Count - 1
                    RegCADList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
            'Image
            AllRegPPT = RegInfo(10).Split("|")

            If RegInfo(10) = "all|#" Or RegInfo(10) = "all|@" Then
                For RegRow = 0 To Form1.ChListImg.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegImgList(RegRow) = True
                    Else
                        RegImgList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListImg.Items.Count - 1
                    RegImgList(RegRow) = AllRegPPT(RegRow)
                Next
            End If

            'Media
            AllRegPPT = RegInfo(11).Split("|")

            If RegInfo(11) = "all|#" Or RegInfo(11) = "all|@" Then
                For RegRow = 0 To Form1.ChListMedia.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegMediaList(RegRow) = True
                    Else
                        RegMediaList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListMedia.Items.Count - 1
                    RegMediaList(RegRow) = AllRegPPT(RegRow)
                Next
            End If

            If RegInfo(12) = "all|#" Or RegInfo(12) = "all|@" Then
                For RegRow = 0 To Form1.ChListComplex.Items.Count - 1
                    If RegInfo(5) = "all|#" Then
                        RegComplexList(RegRow) = True
                    Else
                        RegComplexList(RegRow) = False
                    End If
                Next
            Else
                For RegRow = 0 To Form1.ChListComplex.Items.Count - 1
                    RegComplexList(RegRow) = AllRegPPT(RegRow)
                Next
            End If
        End If

' Shared tail. With a valid licence it clears the LogOutOk setting, locks the login controls, lets
' DoEvents repaint and then blocks the UI thread for four seconds. After that it enables the main
' form's batch features and hides this form after a network login, or disposes it otherwise.
TabChg:
        If VLD Then
            Form1.TVLD.Enabled = True
            SaveSetting("DCDocBatDo", "Default", "LogOutOk", "")
            BNewReg.Enabled = False
            TUser.Enabled = False
            TPassword.Enabled = False
            BRecover.Enabled = False
            BCharge.Enabled = False
            BChange.Enabled = False
            Application.DoEvents()
            Threading.Thread.Sleep(4000)
            Form1.BLogin.Enabled = False
            Form1.ChBat.Enabled = True
            Form1.ChBat.Checked = True
            Form1.ChReadAndDo.Enabled = True
            Form1.ChStep.Enabled = True
            If Haslogin Then
                Me.Visible = False
            Else
                Me.Dispose()
            End If
        Else
' Without a valid licence, the card, charge and change controls follow NeedCharge and the login
' button does the opposite; an inactive network account also jumps here.
NeedChg:
            TCardNo.Enabled = NeedCharge
            BCharge.Enabled = NeedCharge
            BNewReg.Enabled = Not NeedCharge
            If NeedCharge Then
                BRecover.Enabled = False
                BRecover.Tag = "1"
            End If
            BChange.Enabled = NeedCharge
            ' A repeat-login ban puts the logout-code prompt back in the card field and opens it
            ' for input.
            If BanRepeat Then
                TCardNo.Text = "在此粘贴账号共享注销码(￥20/次)"
                TCardNo.Enabled = True
            End If
        End If
    End Sub

End Class
