''' <summary>
''' A Windows Forms dialog for choosing a registration term or a custom set of feature modules. It
''' shows a computed price and, once confirmed, writes a registration record and can request a
''' registration page. UpdatePrice rebuilds the price from the checked items, and nearly every
''' checkbox, list and combo handler calls it; it then writes TotalPrice and the LTotal label. State
''' is shared with the rest of the program through variables not declared in this class, such as
''' TotalPrice, RegType, UType, FunctionList and the List* strings, and is kept with SaveSetting
''' under DCDocBatDo/Default. FReg_Load seeds user, term and prices before BNewReg_Click performs
''' the registration and hands control to FLogin.
''' </summary>
Public Class FReg
    '***注意*** 请勿更改下面的注册价格，否则会造成注册信息有误，无法登录！
    '如果真的想更改价格，需要到代码中修改全部相关项，而不是仅仅更改提示价格！！！
    'RMonth月价、RHalf半年价、RYear年价、RLong长期价(订制版，不轻易提供)

    Dim MySum As Double  '所选子功能汇总注册总价
    ''' <summary>
    ''' Guard flag read by the term radios, the Word, CAD, Img and Media checkboxes and the model
    ''' combo: while it is False, any change there unchecks ChAny (multi-machine mode).
    ''' BNewReg_Click sets it True before replaying values from the server reply into those
    ''' controls, so ChAny survives, and sets it back to False at Do3th.
    ''' </summary>
    Dim RegOp As Boolean 'True表明是选定某个大项功能后的操作，否则是自行更改大项类别时的操作
    Dim ModelPrice As Long '最新的更改功能后的注册价
    ''' <summary>
    ''' When True, BNewReg_Click skips its confirmation and error message boxes. FReg_FormClosing
    ''' sets it before calling BNewReg_Click, and BNewReg_Click also sets it once a registration has
    ''' been changed.
    ''' </summary>
    Dim UnloadMe As Boolean 'true时表明是Form1窗体在调用时需要卸载本窗体
    ''' <summary>
    ''' Set True only in the Finish block of BNewReg_Click. While it is False and ChangeReg is set,
    ''' closing the form runs the registration silently. When it is True, BNewReg_Click re-reads
    ''' MySum from the label.
    ''' </summary>
    Dim HasOk As Boolean '注册类别或功能如果未点击OK按钮的话，其他处无法操作，可直接关闭窗体或者关闭主程序
    ''' <summary>
    ''' Becomes True only at the end of FReg_Load. NNum_ValueChanged checks it, so value changes
    ''' raised while the form is still loading do not overwrite the price with a multi-machine
    ''' amount.
    ''' </summary>
    Dim HasLoaded As Boolean '如果已经加载，表明是用户更改批量注册的标题
    ''' <summary>
    ''' Rebuilds the price from zero on every call, so it can be called any number of times. It adds
    ''' a fixed amount for each checked item of each checked category, halves the Office categories
    ''' for the low-speed version, applies the CmbModel tier multiplier and the ChCommon discount,
    ''' and writes the result to TotalPrice and LTotal. Example: Word items 0 and 1 give 80+128=208,
    ''' low-speed gives 104, CmbModel index 2 gives 364, and ChCommon gives 54.6, stored as 55
    ''' because TempPrice is a Long.
    ''' </summary>
    Private Sub UpdatePrice()
        Dim TempPrice As Long
        TempPrice = 0
        ' GetItemCheckState returns a CheckState, and comparing it with 1 matches only Checked, so
        ' items in the Indeterminate state (2) are not charged. Each index must match the item
        ' order of the Word list on the form.
        If ChWord.Checked Then
            'Word注册计价
            '1.文件复制、移动、删除；归类、去重
            If ChListWord.GetItemCheckState(0) = 1 Then
                TempPrice = TempPrice + 80
            End If
            '2.页眉/页脚删除\添加\修改
            If ChListWord.GetItemCheckState(1) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '3.水印删除、添加、修改
            If ChListWord.GetItemCheckState(2) = 1 Then
                TempPrice = TempPrice + 80
            End If
            '4.提取文档首段非空段重命名
            If ChListWord.GetItemCheckState(3) = 1 Then
                TempPrice = TempPrice + 48
            End If
            '5.每段末尾添加随机白色字
            If ChListWord.GetItemCheckState(4) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '6.随机位置处添加隐藏文字
            If ChListWord.GetItemCheckState(5) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '7.超链接删除、取消、替换
            If ChListWord.GetItemCheckState(6) = 1 Then
                TempPrice = TempPrice + 48
            End If
            '8.文档格式设置
            If ChListWord.GetItemCheckState(7) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '9.文件属性清除、设置
            If ChListWord.GetItemCheckState(8) = 1 Then
                TempPrice = TempPrice + 58
            End If
            '10.繁体转简体
            If ChListWord.GetItemCheckState(9) = 1 Then
                TempPrice = TempPrice + 38
            End If
            '11.删除隐藏/白色文字(与5,6共存)
            If ChListWord.GetItemCheckState(10) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '12.删除空白页面
            If ChListWord.GetItemCheckState(11) = 1 Then
                TempPrice = TempPrice + 60
            End If
            '13.删除Logo/二维码图/广告图片
            If ChListWord.GetItemCheckState(12) = 1 Then
                TempPrice = TempPrice + 80
            End If
            '14.文件内容删除
            If ChListWord.GetItemCheckState(13) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '15.文件内容替换
            If ChListWord.GetItemCheckState(14) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '16.文档首/尾插入文档
            If ChListWord.GetItemCheckState(15) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '17.文档页面设置
            If ChListWord.GetItemCheckState(16) = 1 Then
                TempPrice = TempPrice + 38
            End If
            '18.文件格式转换、转图片
            If ChListWord.GetItemCheckState(17) = 1 Then
                TempPrice = TempPrice + 58
            End If
            '19.解除文档编辑保护(与21互斥)
            If ChListWord.GetItemCheckState(18) = 1 Then
                TempPrice = TempPrice + 30
            End If
            '20.文件名中字符删除/替换/添加
            If ChListWord.GetItemCheckState(19) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '21.设置文档编辑保护(与19互斥)
            If ChListWord.GetItemCheckState(20) = 1 Then
                TempPrice = TempPrice + 30
            End If
            '22.仅文件打印、合并(其他失效)
            If ChListWord.GetItemCheckState(21) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '23.文件读取检测统计
            If ChListWord.GetItemCheckState(22) = 1 Then
                TempPrice = TempPrice + 30
            End If
            '24.文件名更名(跟4,20项不互斥)
            If ChListWord.GetItemCheckState(23) = 1 Then
                TempPrice = TempPrice + 48
            End If
            '25.图片专用处理
            If ChListWord.GetItemCheckState(24) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '26.文档插入版权图片、文字
            If ChListWord.GetItemCheckState(25) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '27.邮件合并，文本转超链接
            If ChListWord.GetItemCheckState(26) = 1 Then
                TempPrice = TempPrice + 48
            End If
            '28.仅提取文档中的图片(其他失效)
            If ChListWord.GetItemCheckState(27) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '29.新建首页插入文件名及背景图
            If ChListWord.GetItemCheckState(28) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '30.仅一键洗稿伪原创(终身版开放)
            If ChListWord.GetItemCheckState(29) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '31.文档排重(终身版开放)
            If ChListWord.GetItemCheckState(30) = 1 Then
                TempPrice = TempPrice + 188
            End If
            '32.仅Word转Mp4视频(参见Pdf-14的功能)
            If ChListWord.GetItemCheckState(31) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '33.仅修改文档MD5码
            If ChListWord.GetItemCheckState(32) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '34.删除图片型文档
            If ChListWord.GetItemCheckState(33) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '35.仅数据抽取汇总入Excel中
            If ChListWord.GetItemCheckState(34) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '36.在文首插入智能自动摘要(未开通，终身版生效)
            If ChListWord.GetItemCheckState(35) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '37.随机页转图片(前3页不转)
            If ChListWord.GetItemCheckState(36) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '38.仅提取并汇总格式相同的Doc中指定页的特定数据
            If ChListWord.GetItemCheckState(37) = 1 Then
                TempPrice = TempPrice + 38
            End If
            ' Only the Word subtotal is in TempPrice at this point. With Word item 9 alone, 38 is
            ' halved to 19. Every Word amount is even, so a Word-only total halves exactly, but
            ' the result can be odd.
            If ChLowVer.Checked Then
                '截止2013年底，OfficeWord类暂不包含订制部分，所以Word低速版为半价
                TempPrice = TempPrice * 1 / 2
            End If
        End If
        If ChPPT.Checked Then
            'PPT注册计价
            '1.清除/设置文档属性
            If ChListPPT.GetItemCheckState(0) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '2.更换母版；格式转换
            If ChListPPT.GetItemCheckState(1) = 1 Then
                TempPrice = TempPrice + 60
            End If
            '3.重制首页、新增尾页；统一字体
            If ChListPPT.GetItemCheckState(2) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '4.文件名指定内容删除、替换、添加
            If ChListPPT.GetItemCheckState(3) = 1 Then
                TempPrice = TempPrice + 98
            End If
            '5.删除指定项目
            If ChListPPT.GetItemCheckState(4) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '6.页眉页脚删除、添加/修改
            If ChListPPT.GetItemCheckState(5) = 1 Then
                TempPrice = TempPrice + 60
            End If
            '7.用首张幻灯片标题重命名文档
            If ChListPPT.GetItemCheckState(6) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '8.仅生成幻灯片缩略预览图
            If ChListPPT.GetItemCheckState(7) = 1 Then
                TempPrice = TempPrice + 128
            End If
            '9.仅一键洗稿伪原创(永久版生效)
            If ChListPPT.GetItemCheckState(8) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '10.幻灯片转图片(前3页不转)
            If ChListPPT.GetItemCheckState(9) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '11.仅PPT转视频Mp4(参见Pdf-13)
            If ChListPPT.GetItemCheckState(10) = 1 Then
                TempPrice = TempPrice + 168
            End If
            If ChLowVer.Checked Then
                TempPrice = TempPrice * 1 / 2
            End If
        End If
        ' ChPdf_CheckedChanged unchecks ChPdf as soon as it is checked, so through the form this
        ' branch is not entered.
        If ChPdf.Checked Then
            'Pdf注册计价
            '1.裁剪白边/黑边/倾斜矫正
            If ChListPdf.GetItemCheckState(0) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '2.清除、设置文档属性
            If ChListPPT.GetItemCheckState(1) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '3.文件更名
            If ChListPPT.GetItemCheckState(2) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '4.页面抽取、分割、删除、插入、复制
            If ChListPPT.GetItemCheckState(3) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '5.仅Pdf批量打印
            If ChListPPT.GetItemCheckState(4) = 1 Then
                TempPrice = TempPrice + 98
            End If
            '6.仅数据抽取；数据删除、数据替换
            If ChListPPT.GetItemCheckState(5) = 1 Then
                TempPrice = TempPrice + 98
            End If
            '7.提取首页首段重命名(高速版生效)
            If ChListPPT.GetItemCheckState(6) = 1 Then
                TempPrice = TempPrice + 68
            End If
            '8.随机页转图片(前3页不转)
            If ChListPPT.GetItemCheckState(7) = 1 Then
                TempPrice = TempPrice + 168
            End If
            '9.Pdf页面处理
            If ChListPPT.GetItemCheckState(8) = 1 Then
                TempPrice = TempPrice + 98
            End If
            '10.仅Pdf合并
            If ChListPPT.GetItemCheckState(9) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '11.仅图片排版成Pdf
            If ChListPPT.GetItemCheckState(10) = 1 Then
                TempPrice = TempPrice + 88
            End If
            '12.固定密码加密/随机密码加密
            If ChListPPT.GetItemCheckState(11) = 1 Then
                TempPrice = TempPrice + 38
            End If
            '13.仅Pdf转mp4(终身版开放)
            If ChListPPT.GetItemCheckState(12) = 1 Then
                TempPrice = TempPrice + 188
            End If
            '14.检测Pdf页数
            If ChListPPT.GetItemCheckState(13) = 1 Then
                TempPrice = TempPrice + 38
            End If
            '15.Pdf转Doc
            If ChListPPT.GetItemCheckState(14) = 1 Then
                TempPrice = TempPrice + 128
            End If
        End If
        ' The single CAD item adds 58. No low-speed halving is applied here, because the halving
        ' steps sit only inside the Word, PPT and Excel branches.
        If ChCAD.Checked Then
            'CAD相关类注册计价
            'CAD转Pdf/JPg（或仅打印）
            If ChListCAD.GetItemCheckState(0) = 1 Then
                TempPrice = TempPrice + 58
            End If
        End If
        If ChExcel.Checked Then
            'Excel注册计价
            '1.清除/设置文档属性
            If ChListExcel.GetItemCheckState(0) = 1 Then
                TempPrice = TempPrice + 98
            End If
            '2.文件名特殊字符的删除、替换、添加
            If ChListExcel.GetItemCheckState(1) = 1 Then
                TempPrice = TempPrice + 60
            End If
            '3.取消/删除超链接、网址、手机号
            If ChListExcel.GetItemCheckState(2) = 1 Then
                TempPrice = TempPrice + 80
            End If
            If ChLowVer.Checked Then
                TempPrice = TempPrice * 1 / 2
            End If
        End If

        ' Txt, Img, Media and Complex add no amount to the price. Their selections only show up in
        ' the flag strings that BNewReg_Click builds.
        If ChTxt.Checked Then
            'Txt相关类注册计价
        End If

        If ChImg.Checked Then
            'Img相关类注册计价
        End If

        If ChMedia.Checked Then
            'Media相关类注册计价
        End If
        If ChComplex.Checked Then
            'Complex相关类注册计价
        End If

        ' CmbModel picks the tier multiplier: index 1 gives ×2.5, index 2 gives ×3.5, index 3
        ' gives ×10, and index 0 or no selection leaves the sum unchanged. Assigning the Double
        ' result back to the Long rounds half to even: a low-speed Word sum of 19 at index 1 gives
        ' 47.5, stored as 48.
        If CmbModel.SelectedIndex = 1 Then
            TempPrice = TempPrice * 2.5
        ElseIf CmbModel.SelectedIndex = 2 Then
            TempPrice = TempPrice * 3.5
        ElseIf CmbModel.SelectedIndex = 3 Then
            TempPrice = TempPrice * 10  '默认加10倍！！！
        End If
        ' Applied after the tier, so the discount scales the already multiplied amount. For
        ' example, 228 × 0.15 = 34.2 is stored as 34.
        If ChCommon.Checked Then
            TempPrice = TempPrice * 0.15  '大众版大幅度优惠85%
        End If
        TotalPrice = TempPrice
        ' Setting LTotal raises LTotal_TextChanged, which copies the text back into TotalPrice and
        ' hides the label while RLong is checked.
        LTotal.Text = TotalPrice
    End Sub

    ''' <summary>
    ''' If the user closes the dialog during a change of registration without finishing it, the
    ''' registration runs first, with UnloadMe set so no prompts appear. The shown amount is then
    ''' persisted as TPSum for the next start.
    ''' </summary>
    Private Sub FReg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If HasOk = False And ChangeReg = True Then
            UnloadMe = True
            BNewReg_Click(sender, e)
        End If
        ' A blank label leaves TotalPrice unchanged. Otherwise Val reads the leading number, so
        ' "228" gives 228 and text that does not start with a digit gives 0.
        If LTotal.Text.Trim = "" Then
        Else
            TotalPrice = Val(LTotal.Text)
        End If
        SaveSetting("DCDocBatDo", "Default", "TPSum", TotalPrice)
    End Sub

    ''' <summary>
    ''' Prepares the form: it picks a default account number, restores the model index, user and
    ''' password from settings, selects the term matching RegDTType, applies the low-speed pricing
    ''' if that mode is on, and locks the fields when ChangeReg is set. Many of the assignments here
    ''' raise CheckedChanged and SelectedIndexChanged handlers, which recompute LTotal and RegType
    ''' as a side effect.
    ''' </summary>
    Private Sub FReg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim AllSubDirs As String = ""
        Dim AllSubDirsA() As String
        Dim UBdA As Integer
        Dim TmpStr As String
        Dim MinDir As String
        ' A number saved by an earlier run skips the directory scan below.
        MinDir = GetSetting("DCDocBatDo", "Default", "MyQQ", "")
        If MinDir = "" Then
            Dim TmpDir As String
            Dim TmpDirA As String
            ' The path is built from the first three characters of the Windows folder (the drive
            ' root, such as C:\) plus the current user's Roaming AppData subfolder. Its
            ' subdirectory names are the candidates.
            TmpDir = Strings.Left(Environ("windir"), 3) + "Users\" & Environ("username") + "\AppData\Roaming\Tencent\Users"
            ' Dir with a path starts a new enumeration and returns its first entry. Each later
            ' parameterless Dir() returns the next entry, and returns an empty string once the
            ' entries run out.
            TmpDirA = Dir(TmpDir + "\*", FileAttribute.Directory)

            If TmpDirA = "" Then GoTo LoxLocking
            While Not TmpDirA = ""
                ' Each pass fetches the next entry before testing it. The empty string that ends
                ' the enumeration fails IsNumeric, so it is never added.
                TmpDirA = Dir()
                ' Only all-digit names of 5 to 11 characters are kept: "123456" passes, while
                ' "1234" and "abc" do not. Each kept name is followed by a CRLF.
                If TmpDirA <> ".." And IsNumeric(TmpDirA) And Len(TmpDirA) > 4 And Len(TmpDirA) < 12 Then
                    AllSubDirs = AllSubDirs + TmpDirA + vbCrLf
                End If
                ' Keeps the message loop running while a large folder is scanned.
                My.Application.DoEvents()
            End While

            ' This label jump also covers the case where entries exist but none qualifies; MinDir
            ' then stays empty and nothing is saved.
            If AllSubDirs = "" Then GoTo LoxLocking
            ' Every kept name ends with a CRLF, so Split yields one trailing empty element. The
            ' loop therefore stops at UBdA - 1. For two names A and B, the array is {A, B, ""},
            ' UBdA is 2, and only i = 1 runs.
            AllSubDirsA = Split(AllSubDirs, vbCrLf)
            UBdA = UBound(AllSubDirsA)
            MinDir = AllSubDirsA(0)
            CmbUsers.Items.Add(MinDir)
            CmbUsers.Enabled = True
            For i = 1 To UBdA - 1
                CmbUsers.Items.Add(AllSubDirsA(i))
                ' Val compares numerically, so "99999" beats "100000" even though it would sort
                ' after it as text. The smallest number becomes the default account.
                If Val(AllSubDirsA(i)) < Val(MinDir) Then
                    MinDir = AllSubDirsA(i)
                End If
            Next i
' Target of both early exits above. Labels are scoped to their procedure, so this one is separate
' from the label of the same name in BNewReg_Click.
LoxLocking:
        End If
        If MinDir <> "" Then
            ' Caches the chosen number so later loads skip the scan.
            SaveSetting("DCDocBatDo", "Default", "MyQQ", MinDir)
        End If

        ' GetSetting returns a string that is converted to the index (default 0). The assignment
        ' raises CmbModel_SelectedIndexChanged, which sets CustRegType and recalculates.
        CmbModel.SelectedIndex = GetSetting("DCDocBatDo", "Default", "RegType", 0)
        ' If the file named by joining the two control Tags is absent from AppPath, OffLine
        ' becomes False. ChOffline_CheckedChanged then refuses to stay checked.
        If Dir(AppPath & "\" & ChOffline.Tag + GrpRegType.Tag) = "" Then OffLine = False
        TUser.Text = GetSetting("DCDocBatDo", "Default", "User", "请取您的用户名")
        TPassword.Text = GetSetting("DCDocBatDo", "Default", "Password", "000000")
        ' RegDTType maps to a term: 0 month, 1 half year, 2 full year, 3 long term, 4 custom
        ' model. Checking a radio that was not already checked raises its handler, which puts the
        ' radio's Tag into LTotal and therefore into TotalPrice. Case 4 also restores the saved
        ' model index.
        Select Case RegDTType
            Case 0
                TotalPrice = MonPrice
                RMonth.Checked = True
            Case 1
                TotalPrice = HalfYearPrice
                RHalf.Checked = True
                '默认不计季度价，因为没有季度的使用必要
            Case 2
                TotalPrice = FullYearPrice
                RYear.Checked = True
            Case 3
                TotalPrice = LongPrice
                RModel.Checked = True
            Case 4
                CmbModel.SelectedIndex = CustRegType
                RModel.Checked = True
                RModel.Enabled = True
        End Select
        ' If the selected radio was already checked, no handler ran, so TotalPrice still holds the
        ' price variable assigned above. Otherwise it holds the Tag amount written through
        ' LTotal_TextChanged.
        LTotal.Text = TotalPrice
        SaveSetting("DCDocBatDo", "Default", "TPSum", TotalPrice)
        '低速版Word和PPT、Excel半价、digit-法规检测+5、视频影音水印类核9成、并发加1倍其它全免费！！！
        If Form1.ChLowVer.Checked Or LowVersion Then
            ' Low-speed mode comes from the main form's checkbox or the saved LowVersion flag. It
            ' fixes the monthly card at 58 and, unless this is a change of registration, disables
            ' the half-year, year and long-term choices.
            GrpRegType.Text = "注册类别(一机一码；注册价有变动不另行通知，以当前版本为准)："
            RMonth.Text = "月卡(￥58)"
            RMonth.Tag = 58
            RHalf.Text = "半年卡(￥？)"
            If ChangeReg = False Then RHalf.Enabled = False
            RYear.Text = "年卡(￥？)"
            If ChangeReg = False Then RYear.Enabled = False
            RLong.Text = "永久版(￥？)"
            If ChangeReg = False Then RLong.Enabled = False
            ' If the box was not already checked, this raises ChLowVer_CheckedChanged, which asks
            ' its Yes/No question and probes the Office applications during load.
            ChLowVer.Checked = True
            If ChangeReg Then
                ChLowVer.Enabled = True
            Else
                ChLowVer.Enabled = False
            End If
            MonPrice = 58
            TotalPrice = MonPrice
            ' Me.Tag keeps a copy of the adjusted window title.
            Me.Text = Replace(Me.Text, "亿彩Word文档批量高速处理大师", "亿彩文档批量处理大师")
            Me.Tag = Me.Text
        End If
        ' A change of an existing registration locks the credentials and offline mode and forces
        ' ChNewReg on. ChNewReg's handler shows no prompt in this state because ChangeReg is True.
        If ChangeReg Then
            BNewReg.Enabled = True
            TUser.Enabled = False
            TPassword.Enabled = False
            ChNewReg.Enabled = False
            ChNewReg.Checked = True
            ChOffline.Enabled = False
        End If
        ' With no amount to show, the monthly term is selected, and its handler fills the label
        ' from RMonth.Tag.
        If LTotal.Text = "" Then RMonth.Checked = True
        ' A detected account number replaces any saved user name with "QQ" plus the number and
        ' locks the field. A double-click on Label6 can unlock it again.
        If MinDir <> "" Then
            TUser.Text = "QQ" + MinDir
            TUser.Enabled = False
        End If
        ' From here on, NNum changes are allowed to recompute the multi-machine price.
        HasLoaded = True
    End Sub

    Private Sub RModel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RModel.CheckedChanged
        '(默认要求所有功能都要勾选，不足15个子功能的话，而一个大类多于15个的话，就拆分开出售【配置技术人员。。。。】)
        If RegOp = False Then
            ' Runs on uncheck as well as check, so leaving custom mode also resets every category.
            ChAny.Checked = False
        End If
        ' Clearing each category raises its handler, which removes that category's token from
        ' FunctionList and recalculates. FunctionList is then reassigned below, after these
        ' handlers have run.
        ChWord.Checked = False
        ChWord.Enabled = RModel.Checked
        ChPPT.Checked = False
        ChPPT.Enabled = RModel.Checked
        ChPdf.Checked = False
        ChTxt.Checked = False
        ChExcel.Checked = False
        ChExcel.Enabled = RModel.Checked
        ' The tier combo only matters for custom registrations, so it follows the radio's state.
        CmbModel.Enabled = RModel.Checked
        ChImg.Checked = False
        ChImg.Enabled = RModel.Checked
        ChCAD.Checked = False
        ChCAD.Enabled = RModel.Checked
        ChMedia.Checked = False
        ChMedia.Enabled = RModel.Checked
        ChComplex.Checked = False
        ChComplex.Enabled = RModel.Checked
        LTotal.Text = ModelPrice
        ' RegType is set to 4 on both check and uncheck. Another term radio that becomes checked
        ' sets its own RegType in its own handler.
        RegType = 4
        ' Entering custom mode starts FunctionList at "Word|", and every category checked
        ' afterwards appends its own token to it.
        If RModel.Checked = True Then FunctionList = "Word|" Else FunctionList = ""
        If RModel.Checked = False Then
            ChWord.Enabled = False
            ChPPT.Enabled = False
            ChExcel.Enabled = False
            ChTxt.Enabled = False
            ChPdf.Enabled = False
            ChWord.Checked = False
            ChPPT.Checked = False
            ChExcel.Checked = False
            ChTxt.Checked = False
            ChPdf.Checked = False

        End If
        ' With all categories cleared the recomputed sum is 0, and that value replaces the label
        ' text assigned above.
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' The PPT list is usable only while its category is checked. Checking appends "PPT|", and
    ''' unchecking removes every "PPT|" through String.Replace, so FunctionList tracks the checked
    ''' categories.
    ''' </summary>
    Private Sub ChPPT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChPPT.CheckedChanged
        ChListPPT.Enabled = ChPPT.Checked
        If ChPPT.Checked Then
            FunctionList = FunctionList + "PPT|"
        Else
            FunctionList = FunctionList.Replace("PPT|", "")
        End If
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Checking Pdf is undone at once with a beep. The uncheck raises this handler again with
    ''' Checked False, which disables the list, removes "Pdf|" and recalculates. The outer call then
    ''' repeats the same steps.
    ''' </summary>
    Private Sub ChPdf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChPdf.CheckedChanged
        If ChPdf.Checked Then
            ChPdf.Checked = False
            Beep()
        End If
        ChListPdf.Enabled = ChPdf.Checked
        If ChPdf.Checked Then
            FunctionList = FunctionList + "Pdf|"
        Else
            FunctionList = FunctionList.Replace("Pdf|", "")
        End If
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Same immediate revert as for Pdf, applied to the Txt category.
    ''' </summary>
    Private Sub ChTxt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChTxt.CheckedChanged
        If ChTxt.Checked Then
            ChTxt.Checked = False
            Beep()
        End If
        ChListTxt.Enabled = ChTxt.Checked
        If ChTxt.Checked Then
            FunctionList = FunctionList + "Txt|"
        Else
            FunctionList = FunctionList.Replace("Txt|", "")
        End If
        UpdatePrice()
    End Sub


    ''' <summary>
    ''' Keeps the Excel list and the "Excel|" token in step with the checkbox. Unlike Word, this
    ''' handler leaves ChAny as it is.
    ''' </summary>
    Private Sub ChExcel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChExcel.CheckedChanged
        ChListExcel.Enabled = ChExcel.Checked
        If ChExcel.Checked Then
            FunctionList = FunctionList + "Excel|"
        Else
            FunctionList = FunctionList.Replace("Excel|", "")
        End If
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Besides the list and the "Word|" token, changing Word cancels multi-machine mode unless
    ''' BNewReg_Click is replaying server data.
    ''' </summary>
    Private Sub ChWord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChWord.CheckedChanged
        ChListWord.Enabled = ChWord.Checked
        If ChWord.Checked Then
            FunctionList = FunctionList + "Word|"
        Else
            FunctionList = FunctionList.Replace("Word|", "")
        End If
        If RegOp = False Then
            ChAny.Checked = False
        End If
        UpdatePrice()
    End Sub

    Private Sub GrpRegType_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpRegType.Enter
        ' Whenever focus enters the term group, the tier resets to index 0. Through
        ' CmbModel_SelectedIndexChanged this updates CustRegType and recalculates at multiplier 1.
        CmbModel.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Runs on uncheck as well as check, so LTotal and RegType hold whatever the term radio that
    ''' fired last wrote.
    ''' </summary>
    Private Sub RMonth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RMonth.CheckedChanged
        If RegOp = False Then
            ChAny.Checked = False
        End If
        ' The amount shown is the radio's Tag, which ChLowVer_CheckedChanged and
        ' ChCommon_CheckedChanged rewrite, for example 288 for the normal tier, 58 for low-speed
        ' and 38 for the common edition.
        LTotal.Text = RMonth.Tag
        RegType = 0
    End Sub

    Private Sub RHalf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RHalf.CheckedChanged
        If RegOp = False Then
            ChAny.Checked = False
        End If
        LTotal.Text = RHalf.Tag
        RegType = 1
    End Sub

    Private Sub RYear_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RYear.CheckedChanged
        If RegOp = False Then
            ChAny.Checked = False
        End If
        LTotal.Text = RYear.Tag
        RegType = 2
    End Sub

    Private Sub RLong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RLong.CheckedChanged
        If RegOp = False Then
            ChAny.Checked = False
        End If
        LTotal.Text = RLong.Tag
        ' When this radio is checked, 6000 replaces the Tag amount. LTotal_TextChanged hides the
        ' label on that text change, and the Visible assignment after the colon shows it again.
        If RLong.Checked = True Then LTotal.Text = 6000 : LTotal.Visible = True
        RegType = 3
    End Sub

    Private Sub TUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TUser.TextChanged
        ' Registration needs both a user name and a password that are not blank; recovery needs
        ' only the user name. IIf evaluates both branches, which is harmless here because both are
        ' constants.
        BNewReg.Enabled = IIf(TUser.Text.Trim = "" Or TPassword.Text.Trim = "", False, True)
        BRecover.Enabled = IIf(TUser.Text.Trim = "", False, True)
    End Sub

    Private Sub TPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TPassword.TextChanged
        BNewReg.Enabled = IIf(TUser.Text.Trim = "" Or TPassword.Text.Trim = "", False, True)
    End Sub

    Private Sub TUser_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TUser.Validating
        ' Trimming on Validating means the stored and submitted name never has leading or trailing
        ' spaces, provided focus left the box before the button was pressed.
        TUser.Text = TUser.Text.Trim
    End Sub


    Private Sub TPassword_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TPassword.Validating
        TPassword.Text = TPassword.Text.Trim

    End Sub

    '1个IP仅限每天免费注册3个VIP用户，第2天起，需要交30元或者邀请3个朋友注册免费使用一年或永久性免费升级功能：
    Dim NewRegStr As String = "http://www.regserver.example/kma/downs/AutoReg/NewReg.php?user=MyUser&pwd=MyPwd&App=MyApp&pwdback=MyBack"
    ''' <summary>
    ''' Performs the registration. It confirms with the user, checks that a term is chosen, and
    ''' encodes per-category feature flags into the List* strings. It writes the record into
    ''' properties of a template document through Aspose.Words, and in multi-machine mode requests a
    ''' registration page and parses the reply. Finally it updates settings, the low-speed marker
    ''' file and FLogin, then either closes this form or re-enables editing.
    ''' </summary>
    Private Sub BNewReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BNewReg.Click
        '1个IP仅限每天免费注册3个VIP用户，第2天起，需要交30元或者邀请3个朋友注册免费使用一年或永久性免费升级功能：
        Dim NewRegStr As String = "http://www.regserver.example/kma/downs/AutoReg/NewReg.php?user=MyUser&pwd=MyPWD&MulN=" & NNum.Value & "&App=MyAPP&pwdback=&info="
        Dim NetRegOK As Boolean '网络注册是否成功
        ' Set only when the server answers with the success marker. It later disables the charge
        ' controls on FLogin.
        Dim OffRegOk As Boolean '一切都成功或者离线备用注册了
        ' Set together with HasReged when the server reply contains "username".
        Dim NoNNet As Boolean '表示是否合法成功使用此用户名
        Dim IOff As Boolean
        Dim OnSucc As Boolean
        Dim HasReg As Boolean
        Dim NoSucc As Boolean
        ' When True, control ends with the name and password fields editable again, and UnloadMe
        ' is set.
        Dim HasChangeReg As Boolean
        Dim HasResetReg As Boolean
        Dim MyUrl As String
        Dim AnswerA As Integer
        Dim FirstStr As String
        Dim RegStr As String '本地代码加密用户名、密码、类型+总价+所注册所有子功能编号字符
        Dim DsDate As Date
        OnSucc = False
        OffRegOk = False
        NetRegOK = False
        IOff = False
        HasReg = False
        NoSucc = False
        HasChangeReg = False
        NoNNet = False
        HasResetReg = False
        ' With UnloadMe set (the close path), no confirmation is asked, so closing the form
        ' registers with whatever is selected.
        If UnloadMe = False Then
            AnswerA = MsgBox("确定已经选择好注册的类别或功能？一旦注册将不可自行更改！" + vbCrLf + _
            "注意：如果您已经在其他电脑上注册过此用户名，或者想一个账户，" + vbCrLf + _
            "多部电脑非同时登录使用，请务必勾选【多机模式】！", vbInformation + vbYesNo + vbDefaultButton2, "消息")
            If AnswerA = vbNo Then Exit Sub
        End If
        ' Falls through only when one of the five term radios is checked. Otherwise it selects the
        ' monthly term, whose handler sets RegType 0 and the monthly price, and then aborts.
        If RMonth.Checked Or RModel.Checked Or RHalf.Checked Or RLong.Checked Or RYear.Checked Then
        Else
            MsgBox("您尚未选择要注册的类型！", vbCritical, "消息") : RMonth.Checked = True : Exit Sub
        End If
        ' In VB.NET a single As clause applies to every name in the list, so all nine loop
        ' counters are Long.
        Dim Nm, Ns, Nt, Nu, Nv, Nw, Nx, Ny, Nz As Long
        Dim TempSt As String
        Dim DtTmp As Date
        Dim TmpPub As Boolean
        Dim HasReged As Boolean
        ' Both names are Strings. Kil1 starts as Nothing, and the & operator treats Nothing as an
        ' empty string, so the first append works.
        Dim Kil1, Kil2 As String
        Dim Dft As Integer
        Dim TSec As Object '计秒
        Dim StrArray() As String

        ' When the HasBeenCrk flag is set, registration stops here; a message box appears only
        ' when the form is not being unloaded.
        If HasBeenCrk Then
            If UnloadMe = False Then
                MsgBox("程序异常，请向作者QQ10000001/微信13900000000重新索取升级包！", vbCritical + vbOKOnly, "消息")
            End If
            Beep()
            Exit Sub
        End If

        ' Custom registration path: it needs at least one category token in FunctionList, warns
        ' about default user names, locks the inputs, recalculates, and then encodes every checked
        ' category's item states.
        If RModel.Checked Then
            ' Each token ends with "|", so any token gives a length of at least 4; an empty list
            ' gives 0.
            If FunctionList.Length < 2 Then
                If UnloadMe = False Then
                    MsgBox("您尚未选择要注册的功能模块！", vbCritical, "消息")
                End If
                Exit Sub
            End If
            ' And binds tighter than Or, so the warning appears when the name is "newuser" in any
            ' letter case, or when it is the placeholder text while ChAny is checked.
            If TUser.Text.Trim.ToLower = "newuser" Or TUser.Text.Trim = "请取您的用户名" And ChAny.Checked Then
                ' Only Ignore continues with the default name. Abort or Retry leave the method.
                Dft = MsgBox("建议勿使用默认的用户名作为你的用户名！", vbAbortRetryIgnore + vbCritical + vbQuestion + vbDefaultButton2, "消息")
                If Dft = vbIgnore Then
                Else
                    Exit Sub
                End If
            End If
            ' The inputs are locked before the long steps below, so the selection cannot change
            ' while it is being encoded.
            ChCommon.Enabled = False
            BNewReg.Enabled = False
            GrpRegType.Enabled = False
            TUser.Enabled = False
            TPassword.Enabled = False
            ' Recalculates so TotalPrice matches the current checks before they are encoded and
            ' saved.
            UpdatePrice()
            '单个WORD功能的组装处理
            If ChWord.Checked Then
                '同理循环获取各个单项，然后加起来转换一下计费即可
                For Nm = 0 To ChListWord.Items.Count - 1
                    ' Builds one flag per list item: for a four-item list with items 0 and 2
                    ' checked, the result is "all|1|0|1|0|". CustomRegSum is incremented once for
                    ' each checked item across all categories.
                    If ChListWord.GetItemCheckState(Nm) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nm
                ' Kil1 can only be empty when the list has no items; that case is encoded as
                ' "all|@".
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListWord = Kil1
                ' Kil1 is shared by every category block, so it must be cleared before the next
                ' category appends to it.
                Kil1 = ""
            End If
            '单个PPT功能的组装处理
            If ChPPT.Checked Then
                ' PPT uses the same encoding; the Pdf, Txt, Excel, CAD, Img, Media and Complex
                ' blocks below do the same for their own lists.
                For Ns = 0 To ChListPPT.Items.Count - 1
                    If ChListPPT.GetItemCheckState(Ns) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Ns
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListPPT = Kil1
                Kil1 = ""
            End If
            '单个PDF功能的组装处理
            If ChPdf.Checked Then
                For Nt = 0 To ChListPdf.Items.Count - 1
                    If ChListPdf.GetItemCheckState(Nt) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nt
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListPdf = Kil1
                Kil1 = ""
            End If
            '单个TXT功能的组装处理
            If ChTxt.Checked Then
                For Nu = 0 To ChListTxt.Items.Count - 1
                    If ChListTxt.GetItemCheckState(Nu) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nu
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListTxt = Kil1
                Kil1 = ""
            End If
            '单个EXCEL功能的组装处理
            If ChExcel.Checked Then
                For Nv = 0 To ChListExcel.Items.Count - 1
                    If ChListExcel.GetItemCheckState(Nv) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nv
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListExcel = Kil1
                Kil1 = ""
            End If
            '单个CAD功能的组装处理
            If ChCAD.Checked Then
                For Nw = 0 To ChListCAD.Items.Count - 1
                    If ChListCAD.GetItemCheckState(Nw) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nw
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListCAD = Kil1
                Kil1 = ""
            End If
            '单个IMg功能的组装处理
            If ChImg.Checked Then
                For Nx = 0 To ChListIMg.Items.Count - 1
                    If ChListIMg.GetItemCheckState(Nx) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nx
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListImg = Kil1
                Kil1 = ""
            End If
            '单个Media功能的组装处理
            If ChMedia.Checked Then
                For Ny = 0 To ChListMedia.Items.Count - 1
                    If ChListMedia.GetItemCheckState(Ny) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Ny
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListMedia = Kil1
                Kil1 = ""
            End If
            '单个Complex类功能的组装处理
            If ChComplex.Checked Then
                For Nz = 0 To ChListComplex.Items.Count - 1
                    If ChListComplex.GetItemCheckState(Nz) = 1 Then
                        Kil1 = Kil1 & "1|"
                        CustomRegSum = CustomRegSum + 1
                    Else
                        Kil1 = Kil1 & "0|"
                    End If
                Next Nz
                If Kil1 = "" Then
                    Kil1 = "all|@"
                Else
                    Kil1 = "all|" + Kil1
                End If
                ListComplex = Kil1
                Kil1 = ""
            End If
        Else
            ' Term registrations mark every category as "all|#" with zero counted modules. This
            ' distinguishes them from custom strings, which continue with 1/0 flags or equal
            ' "all|@".
            ListWord = "all|#"
            ListPPT = "all|#"
            ListPdf = "all|#"
            ListTxt = "all|#"
            ListExcel = "all|#"
            ListCAD = "all|#"
            ListImg = "all|#"
            ListMedia = "all|#"
            ListComplex = "all|#"
            CustomRegSum = 0
        End If
ReRun:
        ' MyUrl first holds a local file path used as a scratch copy of the template document. It
        ' is later overwritten with the request URL.
        MyUrl = AppPur
        ChCommon.Enabled = False
        Dim TTip As String = ""
        '如果是离线备用注册模式的话：
        If ChOffline.Checked = True Or 1 = 1 Then '临时去除脱机使用功能，因为硬盘序列号在重复安装或去除的情况下不会改变的
            ' Once executed, On Error Resume Next stays in effect until the procedure exits. From
            ' here on, every runtime error in this method is skipped silently, including failed
            ' Kill, CDate or array access calls. The repeated statements below add nothing.
            On Error Resume Next
            Kill(MyUrl)
            On Error Resume Next
            ' The template is named by joining two control Tags. It is copied so the edits below
            ' are made on the scratch path.
            FileCopy(AppPath + "\" + ChOffline.Tag + LPrice.Tag, MyUrl)
            Dim WApp As New Aspose.Words.Document(MyUrl)
            Dim ThisV As Integer
            ThisV = 0
            ' Joins the year, zero-padded month and zero-padded day with hyphens, and CDate parses
            ' that text into DtTmp.
            Dim V() As String = {VerYear.ToString, "-", Format(VerMonth, "00"), "-", Format(VerDay, "00")}
            Dim Nowstr As String = String.Concat(V)
            DtTmp = CDate(Nowstr)
            ' The common edition is recorded as ThisV 1 and also sets the shared PubVer flag.
            If ChCommon.Checked Then ThisV = 1 : PubVer = True
            '将用户名、密码、注册类型、价格、数量属性标题全部保存在文件备注中！！！文末备注安全
            If DspRegFlag Then
                ' The record holds 15 CRLF-separated fields: user, password, RegType, shown total,
                ' the nine List strings in the order Word, PPT, Pdf, Txt, Excel, CAD, Img, Media,
                ' Complex, then ThisV and the build date. The reply parser reads fields back by
                ' these positions. When DspRegFlag is off, HasRegStr keeps its previous value.
                HasRegStr = TUser.Text & vbCrLf & TPassword.Text & vbCrLf & RegType & vbCrLf & LTotal.Text & vbCrLf & ListWord & vbCrLf & ListPPT & vbCrLf & ListPdf & vbCrLf & ListTxt & vbCrLf & ListExcel & vbCrLf & ListCAD & vbCrLf & ListImg & vbCrLf & _
                ListMedia & vbCrLf & ListComplex & vbCrLf & ThisV & vbCrLf & DtTmp
            End If
            RegDTType = RegType
            ' The record and two counters go into the built-in Comments, Keywords and Company
            ' properties of the document.
            WApp.BuiltInDocumentProperties.Comments = HasRegStr
            WApp.BuiltInDocumentProperties.Keywords = CustRegType
            WApp.BuiltInDocumentProperties.Company = CustomRegSum
            '将用户名、密码、注册类型、价格、数量属性全部保存在文件属性中！！！文件属性会被Office破解工具修改！！！
            TempSt = Replace(HasRegStr, "|", "MyDog")
            ' Together with the "|" replacement above, this escapes the separators as words, so
            ' the record can travel as one token: "all|@" becomes "allMyDogMyCat", and CRLF
            ' becomes "CrLf". The reply parser reverses exactly these replacements.
            TempSt = Replace(TempSt, "@", "MyCat")
            TempSt = Replace(TempSt, "#", "MyFish")
            TempSt = Replace(TempSt, vbCrLf, "CrLf")
            If DspRegFlag Then
                ' Sets the template file's last-write time to the build date.
                IO.File.SetLastWriteTime(AppPath & "\" & ChOffline.Tag + LPrice.Tag, DtTmp)
                WApp.BuiltInDocumentProperties.Title = CStr(Now.Year) + "-" + Format(Now.Month, "00") + "-" + Format(Now.Day, "00")
                WApp.BuiltInDocumentProperties.LastSavedBy = CStr(TotalPrice)
            End If
            ' Appends five more fields, each preceded by "MKWMKW": RegType, CustRegType,
            ' CustomRegSum, UType and the tier index. After the server echoes the record back, the
            ' parser turns "MKWMKW" into tabs and reads these fields as indexes 1 to 5.
            HasRegStr = TempSt + "MKWMKW" + CStr(RegType) + "MKWMKW" + CStr(CustRegType) + "MKWMKW" + CStr(CustomRegSum) + "MKWMKW" + CStr(UType) + "MKWMKW" + CStr(CmbModel.SelectedIndex)
            On Error Resume Next
            ' The document is saved to the scratch path and released. The template is then
            ' replaced by the saved copy, and the scratch file is deleted. Any failure among these
            ' steps is skipped silently.
            WApp.Save(MyUrl)
            WApp = Nothing
            On Error Resume Next
            Kill(AppPath & "\" & ChOffline.Tag + LPrice.Tag)
            On Error Resume Next
            FileCopy(MyUrl, AppPath & "\" & ChOffline.Tag + LPrice.Tag)
            On Error Resume Next
            Kill(MyUrl)
            ' The steps below branch on this flag, including the final close-and-login step.
            OnSucc = True
            '启用替代注册
        End If

        If OnSucc = True Then
            HasSaved = True
            SaveSetting("DCDocBatDo", "Default", "RegPWD", TPassword.Text)
            ' A total of 0 or 6800000 is replaced by ten per counted module, so 7 modules give 70.
            If (TotalPrice = 0 Or TotalPrice = 6800000) Then
                TotalPrice = CustomRegSum * 10
            End If
            ' The online request runs only in multi-machine mode. TmpPub is still False at this
            ' point because it is declared in this method. Setting RegOp keeps ChAny checked while
            ' the reply is replayed into the controls.
            If ChAny.Checked And TmpPub = False Then
                '先试用低速本地服务器，然后再切换到真正的高速远程服务器
                '如果返回的数组第一位是1表明是合法用户名注册成功的，同时激活此机或脱机免费使用！！！否则返回“用户名非法，请更名提交！！！”
                RegOp = True
                ' UType records the chosen term as 0 to 3, or 4 for custom.
                If RMonth.Checked Then
                    UType = 0
                ElseIf RHalf.Checked Then
                    UType = 1
                ElseIf RYear.Checked Then
                    UType = 2
                ElseIf RLong.Checked Then
                    UType = 3
                Else
                    UType = 4
                End If

                '(激活联机反网络断掉或者中空的问题，如果联机时请完全自动断网验证价格+功能直接登陆使用，脱机时可手动验证加密密匙，防破解！！！)
                NewRegStr = "http://www.regserver.example/kma/downs/AutoReg/NewReg.php?user=MyUser&pwd=MyPWD&MulN=" & NNum.Value & "&App=MyAPP&t=" & RegType & "&pwdback=&info="
                '现在使用[文件头内容（注：此信息代表价格，请勿将文件泄露给第三方！）][执行模式]用于注册价格中，删除执行功能消息！！！
                MyUrl = Replace(NewRegStr, "MyUser", TUser.Text)
                ' Placeholders are replaced as plain text, so the user name and password go into
                ' the query unencoded. The escaped record is appended after "info=".
                MyUrl = Replace(MyUrl, "MyPWD", TPassword.Text)
                MyUrl = Replace(MyUrl, "MyAPP", "DCDocBatDo") & HasRegStr
                ' A successful download of the info file decides whether the host name is kept. If
                ' it fails, the host name in the request is replaced by HostIP.
                TmpPub = mDownloadFile("http://www.regserver.example/downs/Info.txt", AppPath + "\Info.txt")
                If TmpPub = False Then
                    MyUrl = Replace(MyUrl, "www.regserver.example", HostIP)
                    '将所有http头引用全部改为直接访问相关相同目录下IP，而不是域名，条件：建立子IP,子域名下的完全相同的所有相互间访问地址隔离！！！
                    '使用子网站不仅不可修改直接代码，还必须修改主子页文件头替换！！！本地化效果！！！
                End If
LoopReg:
                ' Up to six attempts are made. An attempt that yields an empty page moves on to
                ' the next one, and any recognised reply ends the loop.
                For i = 0 To 5
                    ' Loading about:blank first clears the previous page, so the check below
                    ' cannot see the reply from an earlier attempt.
                    WB.Navigate("about:blank")
                    WB.Refresh()
                    On Error Resume Next
                    WB.Navigate(MyUrl)
                    DsDate = Now
                    Do
                        My.Application.DoEvents()
                        ' DateDiff counts whole second boundaries, so the wait ends when the page
                        ' is complete or after about seven seconds. DoEvents lets the browser
                        ' control load meanwhile.
                        TSec = DateDiff(DateInterval.Second, DsDate, Now)
                        If TSec > 6 Then Exit Do
                    Loop Until WB.IsBusy = False And WB.ReadyState = WebBrowserReadyState.Complete
                    FirstStr = ""
                    ' If the document is not available, the error is skipped and FirstStr stays
                    ' empty, which makes the attempt count as a retry.
                    FirstStr = WB.Document.Body.OuterHtml
                    ' Three outcomes end the loop. The success marker means a new registration.
                    ' Any text containing "username" means the account exists and the page carries
                    ' its stored record. Any other non-empty page counts as a server failure.
                    If InStr(FirstStr, "Registered Success 2", vbTextCompare) <> 0 Then
                        NetRegOK = True
                        OffRegOk = True
                        NoSucc = True
                        Exit For
                    ElseIf InStr(LCase(FirstStr), "username", vbTextCompare) <> 0 Then
                        ' An existing account: its stored record is parsed back into the form and
                        ' the shared variables.
                        HasReged = True
                        NoNNet = True
                        Dim LStat As Integer
                        Dim ModNumA As String
                        Dim EndStr As String
                        ' The record lies between the first "[" and the last "]". For
                        ' "x[ABC]1234D<b>", the record is "ABC", and the date text starts five
                        ' characters after "]" and runs to the next "<", giving "D". The four
                        ' characters right after "]" are skipped.
                        LStat = InStr(FirstStr, "[", vbTextCompare) : NetRegOK = True
                        SaveSetting("DCDocBatDo", "Default", "NetReg", 1)
                        FirstStr = Mid(FirstStr, LStat + 1)
                        LStat = InStrRev(FirstStr, "]", , vbTextCompare)
                        EndStr = Mid(FirstStr, LStat + 5)
                        FirstStr = Strings.Left(FirstStr, LStat - 1)
                        LStat = InStr(EndStr, "<", vbTextCompare)
                        EndStr = Strings.Left(EndStr, LStat - 1)
                        ' The date text must parse with CDate; if it does not, the error is
                        ' skipped.
                        DsDate = CDate(EndStr)

                        ' Undoes the word escaping applied before sending. "MKWMKW" becomes a tab,
                        ' so the trailing fields can be split off.
                        FirstStr = Replace(FirstStr, "MyDog", "|")
                        FirstStr = Replace(FirstStr, "MyCat", "@")
                        FirstStr = Replace(FirstStr, "MyFish", "#")
                        FirstStr = Replace(FirstStr, "MKWMKW", vbTab)
                        FirstStr = Replace(FirstStr, "CrLf", vbCrLf)
                        ' Takes the number starting five characters after the last "MulN",
                        ' skipping "MulN" and one following character. "MulN=3" gives 3, which
                        ' turns on multi-machine mode with NNum set to 3. Values of 1 or less are
                        ' ignored.
                        LStat = InStrRev(FirstStr, "MulN", , vbTextCompare)
                        If LStat Then
                            ModNumA = Mid(FirstStr, LStat + 5)
                            ModNumA = Val(ModNumA)
                            If Val(ModNumA) > 1 Then ChAny.Checked = True : NNum.Value = ModNumA
                        End If
LoadVar:
                        ' Indexes follow the layout built before sending: 0 is the escaped record,
                        ' then RegType, CustRegType, CustomRegSum, UType and the tier index.
                        StrArray = FirstStr.Split(vbTab) '文件头内容（注：此信息代表价格，请勿将文件泄露给第三方！）
                        HasRegStr = StrArray(0)
                        RegDTType = StrArray(1)
                        RegType = StrArray(1)
                        CustRegType = StrArray(2)
                        CustomRegSum = StrArray(3)
                        UType = StrArray(1)
                        ' Setting the tier raises CmbModel_SelectedIndexChanged, which
                        ' recalculates the price from the current checks. The assignments below
                        ' then overwrite the total with the stored one.
                        CmbModel.SelectedIndex = StrArray(5)
                        ' Splits the record into its 15 fields: 1 is the password, 3 the total, 4
                        ' to 12 the List strings, 13 the public-edition flag and 14 the
                        ' registration date.
                        StrArray = HasRegStr.Split(vbCr)
                        TPassword.Text = StrArray(1)
                        LTotal.Text = StrArray(3)
                        TotalPrice = StrArray(3)
                        ' The low-speed version always charges 58, whatever total was stored.
                        If ChLowVer.Checked Then
                            TotalPrice = 58
                        End If
                        ' FLogin's charge button shows the required amount, for example "≥￥228".
                        FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
                        ListWord = StrArray(4)
                        ListPPT = StrArray(5)
                        ListPdf = StrArray(6)
                        ListTxt = StrArray(7)
                        ListExcel = StrArray(8)
                        ListCAD = StrArray(9)
                        ListImg = StrArray(10)
                        ListMedia = StrArray(11)
                        ListComplex = StrArray(12)
                        PubVer = StrArray(13)
                        PubRegDate = CDate(StrArray(14))
                        ' Checking the matching radio raises its handler. With RegOp True, ChAny
                        ' stays on, and the label takes the radio's Tag amount.
                        If UType = 0 Then RMonth.Checked = True
                        If UType = 1 Then RHalf.Checked = True
                        If UType = 2 Then RYear.Checked = True
                        If UType = 3 Then RLong.Checked = True
                        If UType > 3 Then RModel.Checked = True
                        Exit For
                    ElseIf FirstStr <> "" Then
                        ' A page with other content means the server answered but did not accept
                        ' the request, so the loop stops instead of retrying.
                        NoSucc = True
                        Exit For
                    End If
                Next i
lost:
                '如果网络断开，是否离线使用？？？
            End If

' Falls through to here after the online attempt, or directly when the form is not in
' multi-machine mode.
LoxLocking:
            '组装字符串并保存注册文件头，使用代码加密，文件头内容示例：...\Word1\PPT1\
            If HasReged = False Then
                ' Without a stored record and outside multi-machine mode, the messages, settings
                ' and FLogin updates below are all skipped.
                If ChAny.Checked = False Then GoTo Do3th
                If NoNNet Then
                    AnswerA = MsgBox("用户名已存在，请更换用户名重新注册，或者直接使用！" + vbCrLf + _
                                            "是——更换后重新注册" + vbCrLf + _
                                            "否——我已注册过，放弃重新注册，直接使用此用户名", vbCritical + vbQuestion + vbYesNo + vbDefaultButton2, "消息")
                    If AnswerA = vbYes Then
                        HasChangeReg = True
                        TUser.Enabled = True
                        TPassword.Enabled = True
                        GoTo LabLox
                    ElseIf ChCommon.Checked Then
                        GoTo Do2nd
                    End If
                End If
            End If
            '之前已经成功多机模式注册，只是更改多机数量等参数
Do2nd:
            ' Reached whenever the multi-machine path ran or a stored record was loaded. It
            ' persists the total, switches to network mode, and clears NetRegOK so the
            ' first-registration branch below does not show its message.
            FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
            SaveSetting("DCDocBatDo", "Default", "TPSum", TotalPrice)
            MySum = TotalPrice
            SaveSetting("DCDocBatDo", "Default", "NetReg", 1)
            HasReged = True
            NetRegMode = True
            HasRegHere = True
            HasChangeReg = True
            FLogin.BCharge.Enabled = False
            FLogin.TCardNo.Enabled = False
            FLogin.BNewReg.Enabled = True
            NetRegOK = False
        End If


' Exactly one message is chosen, in this order: first registration, server failure (the user picks
' retry or local mode), plain success, or an updated registration.
Do1stlocal:
        If NetRegOK = True Then
            '第一次注册
            MsgBox("用户名注册成功！" + vbCrLf + "请及时激活账户，否则3天内不激活将会被自动清理掉！", vbInformation + vbOKOnly, "消息")
            FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
            SaveSetting("DCDocBatDo", "Default", "NetReg", 1)
            NetRegMode = True
            OnSucc = True
            If ChCommon.Checked Then
                Form1.ChPub.Checked = True '//上传注册文件头包括自身！！！
            End If
        ElseIf NoSucc = True Then
            ' Yes sets HasChangeReg, which later sets UnloadMe and re-enables the name and
            ' password fields. No keeps the local registration and continues as a success.
            AnswerA = MsgBox("服务器故障，注册失败，请稍候重试！" + vbCrLf + _
                                        "是——稍候重试" + vbCrLf + _
                                        "否——放弃重试，使用本地注册模式", vbCritical + vbQuestion + vbYesNo, "消息")
            If AnswerA = vbYes Then
                HasChangeReg = True
            Else
                FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
                OnSucc = True
                If ChCommon.Checked Then
                    Form1.ChPub.Checked = True '//上传注册文件头包括自身！！！
                End If
            End If
        ElseIf HasChangeReg = False Then
            ' Reached when the server gave no usable answer and the user is not changing the
            ' registration; the local result is reported as a success.
            MsgBox("用户名注册成功！" + vbCrLf + "请及时激活账户，否则3天内不激活将会被自动清理掉！", vbInformation + vbOKOnly, "消息")
            FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
            OnSucc = True
            If ChCommon.Checked Then
                Form1.ChPub.Checked = True '//上传注册文件头包括自身！！！
            End If
        Else
            ' A changed registration ends with UnloadMe set, so any later call on the close path
            ' shows no prompts.
            MsgBox("注册信息已成功更新！", vbInformation + vbOKOnly, "消息")
            FLogin.BCharge.Text = "充 值【额度>=￥" + CStr(TotalPrice) + "】(&C)"
            UnloadMe = True
            If ChCommon.Checked Then
                Form1.ChPub.Checked = True '//上传注册文件头包括自身！！！
            End If
        End If
        ' Any changed registration, whichever branch set the flag, marks the form to be unloaded.
        If HasChangeReg Then UnloadMe = True
        ' Without a server record, UType is derived again from the selected radio, as in the
        ' online branch.
        If HasReged = False Then
            If RMonth.Checked Then
                UType = 0
            ElseIf RHalf.Checked Then
                UType = 1
            ElseIf RYear.Checked Then
                UType = 2
            ElseIf RLong.Checked Then
                UType = 3
            Else
                UType = 4
            End If
        End If
' From here, the entered values are persisted and the form and FLogin are locked into their
' registered state. TPSum is written twice, and the later value from the label text is the one
' kept.
Finish:
        SaveSetting("DCDocBatDo", "Default", "TPSum", TotalPrice)
        ChangeReg = False
        Form1.LReg.Enabled = False
        SaveSetting("DCDocBatDo", "Default", "User", TUser.Text)
        SaveSetting("DCDocBatDo", "Default", "Password", TPassword.Text)
        SaveSetting("DCDocBatDo", "Default", "TPSum", LTotal.Text)
        TUser.Enabled = False
        TPassword.Enabled = False
        BNewReg.Enabled = False
        Form1.BLogin.Enabled = True
        ChNewReg.Enabled = False
        GrpRegType.Enabled = False
        HasOk = True
        '让登陆验证窗口稍作更改，方便使用
        FLogin.TPassword.Enabled = False
        ' FLogin receives the credentials in read-only fields, so the login that follows uses
        ' exactly what was registered.
        FLogin.TPassword.Text = TPassword.Text
        '不允许更改密码
        FLogin.TUser.Text = TUser.Text
        FLogin.TUser.Enabled = False
        FLogin.BNewReg.Enabled = False
        FLogin.TCardNo.Enabled = True
        FLogin.ChQRCode.Checked = True
        FLogin.BCharge.Enabled = True
        FLogin.BRecover.Enabled = False
' Keeps the low-speed marker in step with the checkbox. Low-speed copies ProgramInfos.dll to
' Lowversion.dll and saves LowVersion 1; otherwise the marker is deleted and 0 is saved.
Finish2:
        If ChLowVer.Checked Then
            On Error Resume Next
            FileCopy(AppPath & "\ProgramInfos.dll", AppPath & "\Lowversion.dll")
            LowVersion = True
            SaveSetting("DCDocBatDo", "Default", "LowVersion", 1)
            ChLowVer.Checked = True
            ChLowVer.Enabled = False
            Form1.ChLowVer.Enabled = False
        Else
            LowVersion = False
            SaveSetting("DCDocBatDo", "Default", "LowVersion", 0)
            On Error Resume Next
            Kill(AppPath & "\Lowversion.dll")
        End If
        ' Once registration is complete, MySum is taken from the shown amount, and the label is
        ' rewritten in numeric form.
        If HasOk = True Then
            MySum = Val(LTotal.Text)
            Me.LTotal.Text = MySum
        End If
        ' A fresh server registration leaves charging disabled on FLogin and offers its own
        ' register button instead.
        If OffRegOk Then
            FLogin.BCharge.Enabled = False
            FLogin.TCardNo.Enabled = False
            FLogin.BNewReg.Enabled = True
        End If
        ' On success, the thread waits three seconds, this form is disposed, FLogin is configured
        ' according to whether the server confirmed the registration, and FLogin is shown modally
        ' over Form1. Thread.Sleep blocks the interface during the pause.
        If OnSucc = True Then
            '确定其他属性为只读，不可更改，包括总价不可更改！！！
            System.Threading.Thread.Sleep(3000)
            Me.Dispose()
            If NetRegOK = True Then
                FLogin.TCardNo.Enabled = True
                FLogin.BCharge.Enabled = True
                FLogin.BNewReg.Enabled = False
                FLogin.TUser.Enabled = False
                FLogin.TPassword.Enabled = False
                FLogin.ChQRCode.Checked = True
            Else
                FLogin.TCardNo.Enabled = False
                FLogin.BCharge.Enabled = False
                FLogin.BNewReg.Enabled = True
                FLogin.TUser.Enabled = False
                FLogin.TPassword.Enabled = False
            End If

            FLogin.ShowDialog(Form1)
        ElseIf HasChangeReg = True Then
            ' For a changed registration that did not succeed, the register button is re-enabled
            ' so the user can try again.
            BNewReg.Enabled = True
        Else
            ' In any other case, this form is hidden and re-enabled for editing, and FLogin is
            ' opened with charging available.
            Me.Visible = False
            FLogin.TCardNo.Enabled = True
            FLogin.BCharge.Enabled = True
            BNewReg.Enabled = True
            GrpRegType.Enabled = True
            TUser.Enabled = True
            TPassword.Enabled = True
            FLogin.BNewReg.Enabled = False
            FLogin.ShowDialog(Form1)
        End If
' Shared exit point, also reached directly when neither multi-machine mode nor a stored record
' applies. It re-opens the name and password fields after a change and clears RegOp.
Do3th:
        If HasChangeReg = True Then
            BNewReg.Enabled = True
            TUser.Enabled = True
            TPassword.Enabled = True
        End If
        RegOp = False
        Exit Sub
LabLox:
        '锁定该用户名，防止他人注册，只可更改注册属性续命，不可更改子功能属性！！！
    End Sub

    Private Sub ChNewReg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChNewReg.CheckedChanged
        Dim Answer As MsgBoxResult
        ' The hint appears only while ChNewReg.Tag is empty and this is not a change of
        ' registration. Cancel unchecks the box, which raises this handler again with Checked
        ' False and shows nothing.
        If ChNewReg.Tag = "" And ChNewReg.Checked = True And ChangeReg = False Then
            Answer = MsgBox("如果您之前已经注册过用户名，现在想用原用户名进行注册，" + vbCrLf + _
            "但需要修改注册的功能或类别时，请启用之！", vbInformation + vbOKCancel, "消息")
            If Answer = vbCancel Then ChNewReg.Checked = False
        End If
    End Sub


    Private Sub LTotal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LTotal.TextChanged
        ' Every assignment to LTotal goes through here, so TotalPrice always mirrors the shown
        ' text. The text is converted implicitly.
        TotalPrice = LTotal.Text
        ' The amount is hidden whenever the long-term radio is checked.
        LTotal.Visible = IIf(RLong.Checked, False, True)
    End Sub

    Private Sub ChOffline_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChOffline.CheckedChanged
        ' Label5.Tag works as a shown-once flag for the offline notice.
        If ChOffline.Checked And Label5.Tag = "" Then
            Label5.Tag = "1"
            MsgBox("本机属于长期不联网使用前提下方能启用脱机使用注册模式！", vbInformation, "消息")
        End If
        ' Offline mode is refused with a beep when FReg_Load found no offline file. It also
        ' excludes ChNewReg, which is unchecked and disabled while offline mode is on.
        If ChOffline.Checked And OffLine = False Then
            ChOffline.Checked = False
            Beep()
        End If
        If ChOffline.Checked Then
            ChNewReg.Checked = False
            ChNewReg.Enabled = False
        Else
            ChNewReg.Enabled = True
        End If
    End Sub

    Private Sub CmbModel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbModel.SelectedIndexChanged
        If RegOp = False Then
            ChAny.Checked = False
        End If
        ' The tier index is kept in CustRegType, which is restored on the next load and saved into
        ' the document Keywords property.
        CustRegType = CmbModel.SelectedIndex
        UpdatePrice()
    End Sub


    Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click
    End Sub

    Private Sub Label6_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.DoubleClick
        ' Double-clicking the label re-opens the user name box after FReg_Load locked it, except
        ' during a change of registration.
        If ChangeReg = False Then
            TUser.Enabled = True
            TUser.Focus()
        End If
    End Sub

    Private Sub Label6_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label6.MouseUp
        ' A middle click re-enables the year and long-term choices that low-speed mode disabled.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            RYear.Enabled = True
            RLong.Enabled = True
            RLong.Text = "本机永久版(￥6000)"
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the item's new state is applied, so this recalculation still sees
    ''' the previous state. The SelectedIndexChanged and SelectedValueChanged handlers recalculate
    ''' again after the click is applied.
    ''' </summary>
    Private Sub ChListWord_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChListWord.ItemCheck
        UpdatePrice()
    End Sub

    Private Sub ChListPPT_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChListPPT.ItemCheck
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Runs after the click has taken effect, so it picks up the check state that ItemCheck could
    ''' not yet see.
    ''' </summary>
    Private Sub ChListPPT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListPPT.SelectedIndexChanged
        UpdatePrice()
    End Sub

    Private Sub ChListPdf_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChListPdf.ItemCheck
        UpdatePrice()
    End Sub

    Private Sub ChListPdf_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListPdf.SelectedIndexChanged
        UpdatePrice()
    End Sub

    Private Sub ChListExcel_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChListExcel.ItemCheck
        UpdatePrice()
    End Sub

    Private Sub ChListExcel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListExcel.SelectedIndexChanged
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' One handler serves four lists. Of these, only the CAD item changes the price.
    ''' </summary>
    Private Sub ChListTxt_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ChListTxt.ItemCheck, ChListCAD.ItemCheck, ChListIMg.ItemCheck, ChListMedia.ItemCheck
        UpdatePrice()
    End Sub

    Private Sub ChListTxt_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListTxt.SelectedIndexChanged
        UpdatePrice()
    End Sub

    Private Sub ChListWord_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListWord.SelectedIndexChanged
        UpdatePrice()
    End Sub

    Private Sub BNewReg_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BNewReg.MouseUp
        ' A middle click on the register button makes the custom-model radio available.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            RModel.Enabled = True
        End If
    End Sub

    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click
    End Sub

    Private Sub Label7_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label7.MouseUp
        ' A right click on Label7 also makes the custom-model radio available.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            RModel.Enabled = True
        End If
    End Sub

    Private Sub ChListWord_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChListWord.SelectedValueChanged
        UpdatePrice()
    End Sub

    Private Sub ChListPPT_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChListPPT.SelectedValueChanged
        UpdatePrice()
    End Sub

    Private Sub ChListPdf_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChListPdf.SelectedValueChanged
        UpdatePrice()
    End Sub

    Private Sub ChListExcel_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChListExcel.SelectedValueChanged
        UpdatePrice()
    End Sub

    Private Sub ChListTxt_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChListTxt.SelectedValueChanged, ChListCAD.SelectedValueChanged, ChListIMg.SelectedValueChanged, ChListMedia.SelectedValueChanged
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Switches between low-speed and normal pricing. Checking asks for confirmation, disables the
    ''' form while the Office applications are probed, and, if accepted, installs the low-speed
    ''' tiers (58/88/168/1288) and disables custom mode. Unchecking installs the normal tiers
    ''' (288/688/998/6000). Either way, the label, the radio texts and the shared price variables
    ''' are refreshed from the Tags.
    ''' </summary>
    Private Sub ChLowVer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChLowVer.CheckedChanged
        If ChLowVer.Checked Then
            Dim answer As MsgBoxResult
            Dim TstApp As Object
            ' Answering No unchecks the box at once, and the unchecked pass of this handler then
            ' installs the normal tier.
            answer = MsgBox("确定注册低速版（只有Office Word、PPT、Excel类型存在高低速版本之分）？", vbYesNo + vbInformation, "消息")
            If answer = MsgBoxResult.No Then
                ChLowVer.Checked = False : Exit Sub
            End If
            ' The form stays disabled while applications start, and is re-enabled at the end of
            ' this handler.
            Me.Enabled = False
            ' The saved flags are strings; comparing them with 0 converts them, so "1" skips the
            ' probe for that application.
            WordInstall = GetSetting("DCDocBatDo", "Default", "WordInstall", 0)
            PPTInstall = GetSetting("DCDocBatDo", "Default", "PPTInstall", 0)
            ExcelInstall = GetSetting("DCDocBatDo", "Default", "ExcelInstall", 0)
            ' Each probe runs only when no earlier run recorded the application as installed; the
            ' result is saved so later runs skip it.
            If WordInstall = 0 Then
                On Error Resume Next
                ' Under Resume Next, a failed CreateObject leaves TstApp as Nothing, which the
                ' next line reports as not installed.
                TstApp = CreateObject("Word.Application", "")
                If TstApp Is Nothing Then
                    MsgBox("本机未安装Microsoft Office Word支持应用程序,相关功能将不可使用，请自行先安装！", vbCritical, "消息")
                Else
                    WordInstall = True
                    OfficeVersion = TstApp.version
                    SaveSetting("DCDocBatDo", "Default", "OfficeVersion", 9)
                    SaveSetting("DCDocBatDo", "Default", "WordInstall", 1)
                    TstApp.Quit()
                    TstApp = Nothing
                End If
            End If
            If PPTInstall = 0 Then
                On Error Resume Next
                TstApp = CreateObject("PowerPoint.Application", "")
                If TstApp Is Nothing Then
                    MsgBox("本机未安装Microsoft Office PowerPoint支持应用程序,相关功能将不可使用，请自行先安装！", vbCritical, "消息")
                Else
                    PPTInstall = True
                    OfficeVersion = TstApp.version
                    SaveSetting("DCDocBatDo", "Default", "OfficeVersion", 9)
                    SaveSetting("DCDocBatDo", "Default", "PPTInstall", 1)
                    TstApp.Quit()
                    TstApp = Nothing
                End If
            End If
            If ExcelInstall = 0 Then
                On Error Resume Next
                TstApp = CreateObject("Excel.Application", "")
                If TstApp Is Nothing Then
                    MsgBox("本机未安装Microsoft Office Excel支持应用程序,相关功能将不可使用，请自行先安装！", vbCritical, "消息")
                Else
                    ExcelInstall = True
                    OfficeVersion = TstApp.version
                    SaveSetting("DCDocBatDo", "Default", "OfficeVersion", 9)
                    SaveSetting("DCDocBatDo", "Default", "ExcelInstall", 1)
                    TstApp.Quit()
                    TstApp = Nothing
                End If
            End If

            If answer = MsgBoxResult.Yes Then
                '低速版Word和PPT、Excel半价、digit-法规检测+5、视频影音水印类核9成、并发加1倍其它全免费！！！
                GrpRegType.Text = "注册类别(一机一码；注册价有变动不另行通知，以当前版本为准)："
                RMonth.Text = "月卡(￥58)"
                RMonth.Tag = 58
                MonPrice = 58
            Else
                ChLowVer.Checked = False
            End If
        End If
        ' Both answer paths meet here. The checked state decides the labels, and during a change
        ' of registration the box stays enabled so the choice can be undone.
        If ChLowVer.Checked Then
            GrpRegType.Text = "注册类别(一机一码；注册价有变动不另行通知，以当前版本为准)："
            RMonth.Text = "月卡(￥58)"
            RMonth.Tag = 58
            ' Setting Checked to a value it already has raises no event, so this does not re-enter
            ' the handler.
            ChLowVer.Checked = True
            If ChangeReg Then
                ChLowVer.Enabled = True
            Else
                ChLowVer.Enabled = False
            End If
            MonPrice = 58
            TotalPrice = MonPrice
            Me.Text = Replace(Me.Text, "亿彩Word文档批量高速处理大师", "亿彩文档批量处理大师")
            Me.Tag = Me.Text
        Else
            GrpRegType.Text = "注册类别(一机一码,团购有优惠,推广提成；有变动不另行通知，以当前版本为准)："
            RMonth.Text = "月卡(￥228)"
            RMonth.Tag = 228
            TotalPrice = MonPrice
            Me.Text = Replace(Me.Text, "亿彩Word文档批量高速处理大师", "亿彩文档批量处理大师")
            Me.Tag = Me.Text
        End If
        ' Tag values form the price table that the term radios copy into LTotal when checked.
        If ChLowVer.Checked Then
            RMonth.Tag = 58
            RHalf.Tag = 88
            RYear.Tag = 168
            RLong.Tag = 1288

            ' Custom-module registration is not offered at low-speed prices.
            RModel.Enabled = False
        Else
            RMonth.Tag = 288
            RHalf.Tag = 688
            RYear.Tag = 998
            RLong.Tag = 6000
        End If

        ' Refreshes the shown amount for the current term. RegType 4 (custom) keeps the amount
        ' UpdatePrice computed.
        Select Case RegType
            Case 0
                LTotal.Text = RMonth.Tag
            Case 1
                LTotal.Text = RHalf.Tag
            Case 2
                LTotal.Text = RYear.Tag
            Case 3
                LTotal.Text = RLong.Tag
        End Select
        RMonth.Text = "月卡(￥" & RMonth.Tag & ")"
        RHalf.Text = "半年卡(￥" & RHalf.Tag & ")"
        RYear.Text = "年卡(￥" & RYear.Tag & ")"
        RLong.Text = "本人永久版(￥" & RLong.Tag & ")"
        ' The shared price variables are taken from the Tags by implicit conversion, so FReg_Load
        ' sees these values next time.
        MonPrice = RMonth.Tag
        HalfYearPrice = RHalf.Tag
        FullYearPrice = RYear.Tag
        LongPrice = RLong.Tag
        Me.Enabled = True
    End Sub

    Private Sub Label8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label8.Click
    End Sub

    ''' <summary>
    ''' Picking one of the account numbers found at load puts it into the user name box.
    ''' </summary>
    Private Sub CmbUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbUsers.SelectedIndexChanged
        TUser.Text = CmbUsers.Text
    End Sub

    ''' <summary>
    ''' Base price captured when multi-machine mode is turned on; NNum_ValueChanged scales it.
    ''' </summary>
    Dim BasNum As Double '真正基准数，用于入侵设置自动注册在线处理用户
    ''' <summary>
    ''' The amount restored when multi-machine mode is off; it holds the price from the moment ChAny
    ''' last changed.
    ''' </summary>
    Dim BasNum2 As Double '模拟基准数，用于显示区分多机模式状态下的实时最多能发的数量，而不改变基准值
    Private Sub ChAny_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChAny.CheckedChanged
        '多机模式只能在同一地点远程控制登陆处理，否则，存在一些潜在危机，多用户格式、数据权限、用户名不同！！！
        NNum.Value = 1
        ' The machine count can be edited only in multi-machine mode, and it restarts at 1 on
        ' every toggle.
        NNum.Enabled = ChAny.Checked
        ' The current price becomes the base for scaling when ChAny is checked; when it is
        ' unchecked, that price is kept for restoring.
        MySum = TotalPrice
        If ChAny.Checked Then
            BasNum = MySum
            BasNum2 = BasNum
        Else
            BasNum = 0
            BasNum2 = TotalPrice
        End If
    End Sub

    Private Sub NNum_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles NNum.Validating
        Dim CV As Integer
        CV = Val(NNum.Value)
        ' The count is kept between 1 and 1000: 0 becomes 1 and 5000 becomes 1000.
        If CV < 1 Then CV = 1
        If CV > 1000 Then CV = 1000
        NNum.Value = CV
    End Sub

    Private Sub NNum_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NNum.ValueChanged
        ' In multi-machine mode, every machine after the first adds half the base price, and Int
        ' truncates the result. A base of 288 gives 432 for 2 machines and 576 for 3, and a base
        ' of 55 with 2 machines gives 82.5, truncated to 82.
        If HasLoaded And ChAny.Checked Then
            Dim TmpPrice As Double
            '从第2个起，每个加50%计价
            TmpPrice = Int(BasNum * (1 + 0.5 * (NNum.Value - 1)))
            LTotal.Text = TmpPrice
            TotalPrice = TmpPrice
        ElseIf ChAny.Checked = False And BasNum2 > 0 Then
            ' Outside multi-machine mode, the price saved when ChAny was last toggled is restored,
            ' but only if it is positive.
            TotalPrice = BasNum2
            MySum = BasNum2
            LTotal.Text = TotalPrice
        End If
    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChListMedia.SelectedIndexChanged
    End Sub

    Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click

    End Sub

    ''' <summary>
    ''' Keeps the CAD list and its "CAD|" token in step with the checkbox, and cancels multi-machine
    ''' mode unless server data is being replayed.
    ''' </summary>
    Private Sub ChCAD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChCAD.CheckedChanged
        ChListCAD.Enabled = ChCAD.Checked
        If ChCAD.Checked Then
            FunctionList = FunctionList + "CAD|"
        Else
            FunctionList = FunctionList.Replace("CAD|", "")
        End If
        If RegOp = False Then
            ChAny.Checked = False
        End If
        UpdatePrice()
    End Sub


    ''' <summary>
    ''' The Img category's token is written in upper case, "IMG|", and the remove step must use the
    ''' same spelling.
    ''' </summary>
    Private Sub ChImg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChImg.CheckedChanged
        ChListIMg.Enabled = ChImg.Checked
        If ChImg.Checked Then
            FunctionList = FunctionList + "IMG|"
        Else
            FunctionList = FunctionList.Replace("IMG|", "")
        End If
        If RegOp = False Then
            ChAny.Checked = False
        End If
        UpdatePrice()
    End Sub

    ''' <summary>
    ''' Same pattern for Media: the list state, the "Media|" token, the ChAny reset and a
    ''' recalculation.
    ''' </summary>
    Private Sub ChMedia_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChMedia.CheckedChanged
        ChListMedia.Enabled = ChMedia.Checked
        If ChMedia.Checked Then
            FunctionList = FunctionList + "Media|"
        Else
            FunctionList = FunctionList.Replace("Media|", "")
        End If
        If RegOp = False Then
            ChAny.Checked = False
        End If
        UpdatePrice()
    End Sub

    Private Sub BRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BRecover.Click
    End Sub

    ''' <summary>
    ''' The common edition has its own tier (38/128/268/1098). It is shown only after a Yes; No
    ''' unchecks the box. While it is on, the custom model, multi-machine and low-speed options are
    ''' switched off and disabled, and the monthly term is selected.
    ''' </summary>
    Private Sub ChCommon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChCommon.CheckedChanged
        If ChCommon.Checked Then
            Dim AnswerCommon As MsgBoxResult
            AnswerCommon = MsgBox("确定注册大众版【有偿更新(￥10/次)、有偿服务(￥5-30/次)】？", vbYesNo + vbInformation, "消息")

            ' Checking RMonth here raises its handler, which puts the new 38 Tag into LTotal and
            ' sets RegType 0.
            If AnswerCommon = vbYes Then
                RMonth.Tag = 38
                RHalf.Tag = 128
                RYear.Tag = 268
                RLong.Tag = 1098
                RModel.Enabled = False
                RModel.Checked = False
                ChAny.Checked = False
                ChAny.Enabled = False
                RMonth.Checked = True
                ChLowVer.Checked = False
                ChLowVer.Enabled = False
            Else
                ChCommon.Checked = False
            End If
        Else
            ' Unchecking restores the normal tier and re-enables the options that the common
            ' edition turned off.
            RMonth.Tag = 288
            RHalf.Tag = 688
            RYear.Tag = 998
            RLong.Tag = 6000
            RModel.Enabled = True
            ChAny.Enabled = True
            ChLowVer.Enabled = True
        End If

        ' As in ChLowVer_CheckedChanged, the label, the radio texts and the shared price variables
        ' are refreshed from the Tags; a custom RegType 4 leaves the label unchanged.
        Select Case RegType
            Case 0
                LTotal.Text = RMonth.Tag
            Case 1
                LTotal.Text = RHalf.Tag
            Case 2
                LTotal.Text = RYear.Tag
            Case 3
                LTotal.Text = RLong.Tag
        End Select
        RMonth.Text = "月卡(￥" & RMonth.Tag & ")"
        RHalf.Text = "半年卡(￥" & RHalf.Tag & ")"
        RYear.Text = "年卡(￥" & RYear.Tag & ")"
        RLong.Text = "本人永久版(￥" & RLong.Tag & ")"
        MonPrice = RMonth.Tag
        HalfYearPrice = RHalf.Tag
        FullYearPrice = RYear.Tag
        LongPrice = RLong.Tag
    End Sub

    Private Sub LTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LTotal.Click
    End Sub

End Class
