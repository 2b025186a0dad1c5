<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FReg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FReg))
        Me.ChListWord = New System.Windows.Forms.CheckedListBox
        Me.GrpRegType = New System.Windows.Forms.GroupBox
        Me.NNum = New System.Windows.Forms.NumericUpDown
        Me.LNum = New System.Windows.Forms.Label
        Me.ChLowVer = New System.Windows.Forms.CheckBox
        Me.ChAny = New System.Windows.Forms.CheckBox
        Me.ChOffline = New System.Windows.Forms.CheckBox
        Me.CmbModel = New System.Windows.Forms.ComboBox
        Me.RModel = New System.Windows.Forms.RadioButton
        Me.RLong = New System.Windows.Forms.RadioButton
        Me.RYear = New System.Windows.Forms.RadioButton
        Me.RHalf = New System.Windows.Forms.RadioButton
        Me.RMonth = New System.Windows.Forms.RadioButton
        Me.ChWord = New System.Windows.Forms.CheckBox
        Me.ChPPT = New System.Windows.Forms.CheckBox
        Me.ChExcel = New System.Windows.Forms.CheckBox
        Me.ChPdf = New System.Windows.Forms.CheckBox
        Me.ChTxt = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ChListPPT = New System.Windows.Forms.CheckedListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ChListPdf = New System.Windows.Forms.CheckedListBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ChListExcel = New System.Windows.Forms.CheckedListBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.ChListTxt = New System.Windows.Forms.CheckedListBox
        Me.LPrice = New System.Windows.Forms.Label
        Me.LTotal = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.TUser = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TPassword = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.BNewReg = New System.Windows.Forms.Button
        Me.BRecover = New System.Windows.Forms.Button
        Me.ChNewReg = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChCommon = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.WB = New System.Windows.Forms.WebBrowser
        Me.CmbUsers = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.ChListCAD = New System.Windows.Forms.CheckedListBox
        Me.ChListIMg = New System.Windows.Forms.CheckedListBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.ChListMedia = New System.Windows.Forms.CheckedListBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.ChCAD = New System.Windows.Forms.CheckBox
        Me.ChImg = New System.Windows.Forms.CheckBox
        Me.ChMedia = New System.Windows.Forms.CheckBox
        Me.ChListComplex = New System.Windows.Forms.CheckedListBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.ChComplex = New System.Windows.Forms.CheckBox
        Me.GrpRegType.SuspendLayout()
        CType(Me.NNum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ChListWord
        '
        Me.ChListWord.Enabled = False
        Me.ChListWord.FormattingEnabled = True
        Me.ChListWord.Items.AddRange(New Object() {"1.文件复制、移动、删除；归类、去重", "2.页眉/页脚删除\添加\修改", "3.水印删除、添加、修改", "4.提取文档首段非空段重命名", "5.每段末尾添加随机白色字", "6.随机位置处添加隐藏文字", "7.超链接删除、取消、替换", "8.文档格式设置", "9.文件属性清除、设置", "10.繁体转简体", "11.删除隐藏/白色文字(与5,6共存)", "12.删除空白页面", "13.删除Logo/二维码图/广告图片", "14.文件内容删除", "15.文件内容替换", "16.文档首/尾插入文档", "17.文档页面设置", "18.文件格式转换、转图片", "19.解除文档编辑保护(与21互斥)", "20.文件名中字符删除/替换/添加", "21.设置文档编辑保护(与19互斥)", "22.仅文件打印、合并(其他失效)", "23.文件读取检测统计", "24.文件名更名(跟4,20项不互斥)", "25.图片专用处理", "26.文档插入版权图片、文字", "27.邮件合并，文本转超链接", "28.仅提取文档中的图片(其他失效)", "29.新建首页插入文件名及背景图", "30.仅一键洗稿伪原创(终身版开放)", "31.文档排重(终身版开放)", "32.仅Word转Mp4视频(参见Pdf-14的功能)", "33.仅修改文档MD5码", "34.删除图片型文档", "35.仅数据抽取汇总入Excel中", "36.在文首插入智能自动摘要(未开通，终身版生效)", "37.随机页转图片(前3页不转)", "38.仅提取并汇总格式相同的Doc中指定页的特定数据", "39.永久版免费定制宏"})
        Me.ChListWord.Location = New System.Drawing.Point(11, 116)
        Me.ChListWord.Name = "ChListWord"
        Me.ChListWord.Size = New System.Drawing.Size(306, 468)
        Me.ChListWord.TabIndex = 42
        '
        'GrpRegType
        '
        Me.GrpRegType.Controls.Add(Me.NNum)
        Me.GrpRegType.Controls.Add(Me.LNum)
        Me.GrpRegType.Controls.Add(Me.ChLowVer)
        Me.GrpRegType.Controls.Add(Me.ChAny)
        Me.GrpRegType.Controls.Add(Me.ChOffline)
        Me.GrpRegType.Controls.Add(Me.CmbModel)
        Me.GrpRegType.Controls.Add(Me.RModel)
        Me.GrpRegType.Controls.Add(Me.RLong)
        Me.GrpRegType.Controls.Add(Me.RYear)
        Me.GrpRegType.Controls.Add(Me.RHalf)
        Me.GrpRegType.Controls.Add(Me.RMonth)
        Me.GrpRegType.Location = New System.Drawing.Point(5, 6)
        Me.GrpRegType.Name = "GrpRegType"
        Me.GrpRegType.Size = New System.Drawing.Size(501, 56)
        Me.GrpRegType.TabIndex = 43
        Me.GrpRegType.TabStop = False
        Me.GrpRegType.Tag = ".docx"
        Me.GrpRegType.Text = "注册类别(一机一码,团购有优惠,推广提成；有变动不另行通知，以当前版本为准)："
        '
        'NNum
        '
        Me.NNum.Enabled = False
        Me.NNum.Location = New System.Drawing.Point(434, 34)
        Me.NNum.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NNum.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NNum.Name = "NNum"
        Me.NNum.Size = New System.Drawing.Size(61, 21)
        Me.NNum.TabIndex = 10
        Me.NNum.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LNum
        '
        Me.LNum.AutoSize = True
        Me.LNum.Location = New System.Drawing.Point(346, 39)
        Me.LNum.Name = "LNum"
        Me.LNum.Size = New System.Drawing.Size(89, 12)
        Me.LNum.TabIndex = 9
        Me.LNum.Text = "同时登录部数："
        '
        'ChLowVer
        '
        Me.ChLowVer.AutoSize = True
        Me.ChLowVer.Location = New System.Drawing.Point(434, 19)
        Me.ChLowVer.Name = "ChLowVer"
        Me.ChLowVer.Size = New System.Drawing.Size(60, 16)
        Me.ChLowVer.TabIndex = 8
        Me.ChLowVer.Text = "低速版"
        Me.ChLowVer.UseVisualStyleBackColor = True
        '
        'ChAny
        '
        Me.ChAny.AutoSize = True
        Me.ChAny.Location = New System.Drawing.Point(269, 38)
        Me.ChAny.Name = "ChAny"
        Me.ChAny.Size = New System.Drawing.Size(72, 16)
        Me.ChAny.TabIndex = 7
        Me.ChAny.Text = "多机模式"
        Me.ToolTip1.SetToolTip(Me.ChAny, "一个注册并激活的账号，可以在不同的电脑上非同时使用")
        Me.ChAny.UseVisualStyleBackColor = True
        '
        'ChOffline
        '
        Me.ChOffline.AutoSize = True
        Me.ChOffline.Location = New System.Drawing.Point(225, 38)
        Me.ChOffline.Name = "ChOffline"
        Me.ChOffline.Size = New System.Drawing.Size(48, 16)
        Me.ChOffline.TabIndex = 6
        Me.ChOffline.Tag = "ProgramInfos"
        Me.ChOffline.Text = "脱机"
        Me.ToolTip1.SetToolTip(Me.ChOffline, "本机属于不联网使用时方可启用")
        Me.ChOffline.UseVisualStyleBackColor = True
        '
        'CmbModel
        '
        Me.CmbModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbModel.Enabled = False
        Me.CmbModel.FormattingEnabled = True
        Me.CmbModel.Items.AddRange(New Object() {"月卡", "半年卡", "年卡", "永久版"})
        Me.CmbModel.Location = New System.Drawing.Point(312, 16)
        Me.CmbModel.Name = "CmbModel"
        Me.CmbModel.Size = New System.Drawing.Size(116, 20)
        Me.CmbModel.TabIndex = 5
        '
        'RModel
        '
        Me.RModel.AutoSize = True
        Me.RModel.Location = New System.Drawing.Point(196, 17)
        Me.RModel.Name = "RModel"
        Me.RModel.Size = New System.Drawing.Size(107, 16)
        Me.RModel.TabIndex = 4
        Me.RModel.TabStop = True
        Me.RModel.Text = "按功能模块注册"
        Me.RModel.UseVisualStyleBackColor = True
        '
        'RLong
        '
        Me.RLong.AutoSize = True
        Me.RLong.Location = New System.Drawing.Point(97, 37)
        Me.RLong.Name = "RLong"
        Me.RLong.Size = New System.Drawing.Size(131, 16)
        Me.RLong.TabIndex = 3
        Me.RLong.TabStop = True
        Me.RLong.Tag = "6000"
        Me.RLong.Text = "本人永久版(￥6000)"
        Me.ToolTip1.SetToolTip(Me.RLong, "一次注册，本人可在合理的短期内免费开通不超过3台。")
        Me.RLong.UseVisualStyleBackColor = True
        '
        'RYear
        '
        Me.RYear.AutoSize = True
        Me.RYear.Location = New System.Drawing.Point(12, 39)
        Me.RYear.Name = "RYear"
        Me.RYear.Size = New System.Drawing.Size(89, 16)
        Me.RYear.TabIndex = 2
        Me.RYear.TabStop = True
        Me.RYear.Tag = "998"
        Me.RYear.Text = "年卡(￥998)"
        Me.RYear.UseVisualStyleBackColor = True
        '
        'RHalf
        '
        Me.RHalf.AutoSize = True
        Me.RHalf.Location = New System.Drawing.Point(97, 16)
        Me.RHalf.Name = "RHalf"
        Me.RHalf.Size = New System.Drawing.Size(101, 16)
        Me.RHalf.TabIndex = 1
        Me.RHalf.TabStop = True
        Me.RHalf.Tag = "688"
        Me.RHalf.Text = "半年卡(￥688)"
        Me.RHalf.UseVisualStyleBackColor = True
        '
        'RMonth
        '
        Me.RMonth.AutoSize = True
        Me.RMonth.Checked = True
        Me.RMonth.Location = New System.Drawing.Point(12, 18)
        Me.RMonth.Name = "RMonth"
        Me.RMonth.Size = New System.Drawing.Size(89, 16)
        Me.RMonth.TabIndex = 0
        Me.RMonth.TabStop = True
        Me.RMonth.Tag = "288"
        Me.RMonth.Text = "月卡(￥288)"
        Me.RMonth.UseVisualStyleBackColor = True
        '
        'ChWord
        '
        Me.ChWord.AutoSize = True
        Me.ChWord.Enabled = False
        Me.ChWord.Location = New System.Drawing.Point(10, 67)
        Me.ChWord.Name = "ChWord"
        Me.ChWord.Size = New System.Drawing.Size(48, 16)
        Me.ChWord.TabIndex = 44
        Me.ChWord.Text = "Word"
        Me.ChWord.UseVisualStyleBackColor = True
        '
        'ChPPT
        '
        Me.ChPPT.AutoSize = True
        Me.ChPPT.Enabled = False
        Me.ChPPT.Location = New System.Drawing.Point(54, 67)
        Me.ChPPT.Name = "ChPPT"
        Me.ChPPT.Size = New System.Drawing.Size(42, 16)
        Me.ChPPT.TabIndex = 45
        Me.ChPPT.Text = "PPT"
        Me.ChPPT.UseVisualStyleBackColor = True
        '
        'ChExcel
        '
        Me.ChExcel.AutoSize = True
        Me.ChExcel.Enabled = False
        Me.ChExcel.Location = New System.Drawing.Point(190, 67)
        Me.ChExcel.Name = "ChExcel"
        Me.ChExcel.Size = New System.Drawing.Size(54, 16)
        Me.ChExcel.TabIndex = 46
        Me.ChExcel.Text = "Excel"
        Me.ChExcel.UseVisualStyleBackColor = True
        '
        'ChPdf
        '
        Me.ChPdf.AutoSize = True
        Me.ChPdf.Enabled = False
        Me.ChPdf.Location = New System.Drawing.Point(92, 67)
        Me.ChPdf.Name = "ChPdf"
        Me.ChPdf.Size = New System.Drawing.Size(42, 16)
        Me.ChPdf.TabIndex = 47
        Me.ChPdf.Text = "Pdf"
        Me.ChPdf.UseVisualStyleBackColor = True
        '
        'ChTxt
        '
        Me.ChTxt.AutoSize = True
        Me.ChTxt.Enabled = False
        Me.ChTxt.Location = New System.Drawing.Point(140, 67)
        Me.ChTxt.Name = "ChTxt"
        Me.ChTxt.Size = New System.Drawing.Size(54, 16)
        Me.ChTxt.TabIndex = 48
        Me.ChTxt.Text = "Txt类"
        Me.ChTxt.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(173, 12)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "请勾选要注册的Word功能列表："
        '
        'ChListPPT
        '
        Me.ChListPPT.Enabled = False
        Me.ChListPPT.FormattingEnabled = True
        Me.ChListPPT.Items.AddRange(New Object() {"1.清除/设置文档属性", "2.更换母版；格式转换", "3.重制首页、新增尾页；统一字体", "4.文件名指定内容删除、替换、添加", "5.删除指定项目", "6.页眉页脚删除、添加/修改", "7.用首张幻灯片标题重命名文档", "8.仅生成幻灯片缩略预览图", "9.仅一键洗稿伪原创(永久版生效)", "10.幻灯片转图片(前3页不转)", "11.仅PPT转视频Mp4(参见Pdf-13)", "...待扩展或功能定制"})
        Me.ChListPPT.Location = New System.Drawing.Point(325, 119)
        Me.ChListPPT.Name = "ChListPPT"
        Me.ChListPPT.Size = New System.Drawing.Size(242, 180)
        Me.ChListPPT.TabIndex = 42
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(323, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(215, 12)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "请勾选要注册的PPT功能列表(建设中)："
        '
        'ChListPdf
        '
        Me.ChListPdf.Enabled = False
        Me.ChListPdf.FormattingEnabled = True
        Me.ChListPdf.Items.AddRange(New Object() {"1.裁剪白边/黑边/倾斜矫正", "2.清除、设置文档属性", "3.文件更名", "4.页面抽取、分割、删除、插入、复制", "5.仅Pdf批量打印", "6.仅数据抽取；数据删除、数据替换", "7.提取首页首段重命名(高速版生效)", "8.随机页转图片(前3页不转,同doc第37项设置)", "9.Pdf页面处理", "10.仅Pdf合并", "11.仅图片排版成Pdf", "12.固定密码加密/随机密码加密", "13.仅Pdf转mp4(终身版开放)", "14.检测Pdf页数", "15.Pdf转Doc", "...待扩展或者功能定制"})
        Me.ChListPdf.Location = New System.Drawing.Point(325, 318)
        Me.ChListPdf.Name = "ChListPdf"
        Me.ChListPdf.Size = New System.Drawing.Size(242, 148)
        Me.ChListPdf.TabIndex = 42
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(325, 469)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(227, 12)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "请勾选要注册的Excel功能列表(建设中)："
        '
        'ChListExcel
        '
        Me.ChListExcel.Enabled = False
        Me.ChListExcel.FormattingEnabled = True
        Me.ChListExcel.Items.AddRange(New Object() {"1.清除/设置文档属性", "2.文件名特殊字符的删除、替换、添加", "3.取消/删除超链接、网址、手机号", "...待扩展或功能定制"})
        Me.ChListExcel.Location = New System.Drawing.Point(325, 484)
        Me.ChListExcel.Name = "ChListExcel"
        Me.ChListExcel.Size = New System.Drawing.Size(242, 100)
        Me.ChListExcel.TabIndex = 42
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(325, 303)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(215, 12)
        Me.Label4.TabIndex = 49
        Me.Label4.Text = "请勾选要注册的Pdf功能列表(建设中)："
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(544, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 12)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "请勾选要注册的Txt功能列表(建设中)："
        '
        'ChListTxt
        '
        Me.ChListTxt.Enabled = False
        Me.ChListTxt.FormattingEnabled = True
        Me.ChListTxt.Items.AddRange(New Object() {"...待扩展或功能定制"})
        Me.ChListTxt.Location = New System.Drawing.Point(573, 119)
        Me.ChListTxt.Name = "ChListTxt"
        Me.ChListTxt.Size = New System.Drawing.Size(236, 52)
        Me.ChListTxt.TabIndex = 42
        '
        'LPrice
        '
        Me.LPrice.AutoSize = True
        Me.LPrice.Location = New System.Drawing.Point(475, 68)
        Me.LPrice.Name = "LPrice"
        Me.LPrice.Size = New System.Drawing.Size(77, 12)
        Me.LPrice.TabIndex = 50
        Me.LPrice.Tag = ".dll"
        Me.LPrice.Text = "总注册价：￥"
        '
        'LTotal
        '
        Me.LTotal.AutoSize = True
        Me.LTotal.Location = New System.Drawing.Point(548, 67)
        Me.LTotal.Name = "LTotal"
        Me.LTotal.Size = New System.Drawing.Size(23, 12)
        Me.LTotal.TabIndex = 51
        Me.LTotal.Text = "288"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(508, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 12)
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "用户名："
        '
        'TUser
        '
        Me.TUser.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TUser.Location = New System.Drawing.Point(567, 6)
        Me.TUser.MaxLength = 30
        Me.TUser.Name = "TUser"
        Me.TUser.Size = New System.Drawing.Size(77, 21)
        Me.TUser.TabIndex = 53
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(512, 31)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 12)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "密   码："
        '
        'TPassword
        '
        Me.TPassword.Location = New System.Drawing.Point(567, 29)
        Me.TPassword.MaxLength = 30
        Me.TPassword.Name = "TPassword"
        Me.TPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TPassword.Size = New System.Drawing.Size(75, 21)
        Me.TPassword.TabIndex = 55
        Me.TPassword.Text = "000000"
        Me.ToolTip1.SetToolTip(Me.TPassword, "默认密码000000")
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(575, 63)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(234, 40)
        Me.Label8.TabIndex = 56
        Me.Label8.Text = "请选定好注册类别或功能后注册用户名，请勿恶意注册处，否则3天内不激活将自动清理掉！用户名不能跟系统已存在的同名！"
        '
        'BNewReg
        '
        Me.BNewReg.Location = New System.Drawing.Point(674, 2)
        Me.BNewReg.Name = "BNewReg"
        Me.BNewReg.Size = New System.Drawing.Size(81, 27)
        Me.BNewReg.TabIndex = 57
        Me.BNewReg.Text = "注  册(&R)"
        Me.BNewReg.UseVisualStyleBackColor = True
        '
        'BRecover
        '
        Me.BRecover.Enabled = False
        Me.BRecover.Location = New System.Drawing.Point(773, 22)
        Me.BRecover.Name = "BRecover"
        Me.BRecover.Size = New System.Drawing.Size(36, 26)
        Me.BRecover.TabIndex = 58
        Me.BRecover.Text = "找回密码"
        Me.BRecover.UseVisualStyleBackColor = True
        Me.BRecover.Visible = False
        '
        'ChNewReg
        '
        Me.ChNewReg.AutoSize = True
        Me.ChNewReg.Location = New System.Drawing.Point(673, 35)
        Me.ChNewReg.Name = "ChNewReg"
        Me.ChNewReg.Size = New System.Drawing.Size(72, 16)
        Me.ChNewReg.TabIndex = 59
        Me.ChNewReg.Text = "更改注册"
        Me.ToolTip1.SetToolTip(Me.ChNewReg, "如果您之前已经注册过用户名，现在想用原用户名进行注册，" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "但需要修改注册的功能或类别时，请启用之" & _
                "")
        Me.ChNewReg.UseVisualStyleBackColor = True
        '
        'ChCommon
        '
        Me.ChCommon.AutoSize = True
        Me.ChCommon.BackColor = System.Drawing.Color.Lime
        Me.ChCommon.Location = New System.Drawing.Point(440, 83)
        Me.ChCommon.Name = "ChCommon"
        Me.ChCommon.Size = New System.Drawing.Size(60, 16)
        Me.ChCommon.TabIndex = 64
        Me.ChCommon.Text = "大众版"
        Me.ToolTip1.SetToolTip(Me.ChCommon, "有偿更新(￥10/次)、有偿服务(￥5-30/次)")
        Me.ChCommon.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(15, 85)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(425, 12)
        Me.Label9.TabIndex = 60
        Me.Label9.Text = "月卡、半年卡、年卡、永久版免费更新；按功能模块注册的须重新注册新功能。"
        '
        'WB
        '
        Me.WB.Location = New System.Drawing.Point(842, 148)
        Me.WB.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(250, 250)
        Me.WB.TabIndex = 61
        Me.WB.Tag = ""
        '
        'CmbUsers
        '
        Me.CmbUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbUsers.Enabled = False
        Me.CmbUsers.FormattingEnabled = True
        Me.CmbUsers.Location = New System.Drawing.Point(567, 8)
        Me.CmbUsers.Name = "CmbUsers"
        Me.CmbUsers.Size = New System.Drawing.Size(93, 20)
        Me.CmbUsers.TabIndex = 62
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(576, 177)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(215, 12)
        Me.Label10.TabIndex = 63
        Me.Label10.Text = "请勾选要注册的CAD功能列表(建设中)："
        '
        'ChListCAD
        '
        Me.ChListCAD.Enabled = False
        Me.ChListCAD.FormattingEnabled = True
        Me.ChListCAD.Items.AddRange(New Object() {"1.CAD转Pdf/JPg（或仅打印）", "...待扩展或者功能定制"})
        Me.ChListCAD.Location = New System.Drawing.Point(573, 192)
        Me.ChListCAD.Name = "ChListCAD"
        Me.ChListCAD.Size = New System.Drawing.Size(236, 84)
        Me.ChListCAD.TabIndex = 42
        '
        'ChListIMg
        '
        Me.ChListIMg.Enabled = False
        Me.ChListIMg.FormattingEnabled = True
        Me.ChListIMg.Items.AddRange(New Object() {"0.图片处理参数通用设置", "1.图片相对/绝对裁剪", "2.图片水印", "3.图片缩放", "4.图片格式转换", "5.图片拼合", "6.图片旋转", "7.图片调整", "8.图片压缩", "9.图片贴边", "10.图片分切、分隔", "11.图片颜色裁剪、替换", "12.图片边框", "13.图片叠加/混合", "13.局部模糊或马赛克打码", "14.仅证件照更换背景色", "15.图片文件更名", "16.图片筛查", "17.图片查重", "18.图片排重", "19.图片设置分辨率DPI", "20.图片打二维码", "21.图片文字识别", "22.动态Gif相关处理(裁剪、水印等)", "23.图片去黑边、白边、指定颜色的边", "24.喷绘图分切", "26.透明png相关处理", "27.图片定制大小或者尺寸", "28.图片文件日期时间、拍摄日期时间处理", "29.图片分发", "30.图片/文字替换", "31.图像组合排版", "32.证件制作排版", "33.Exif信息查看", "34.图片转视频", "35.图片浏览挑拣", "36.学生证件/胸牌制作排版", "37.图片定时裁剪", "38.座签/台签制作", "39.扫描件倾斜矫正", "40.多页Tiff处理相关", "41.二维码制作、识别、打印", "42.规则阵列子图分切提取", "43.专用图片上下混合叠加", "44.网店主图批量制作", "45.自定义图片处理条件", "46.圆形、椭圆形裁剪", "47.修改图片MD5码", "48.图片扩边", "49.图片转指定位数的BMP", "...建设中(请参见主页的图片处理百宝箱)"})
        Me.ChListIMg.Location = New System.Drawing.Point(577, 413)
        Me.ChListIMg.Name = "ChListIMg"
        Me.ChListIMg.Size = New System.Drawing.Size(236, 68)
        Me.ChListIMg.TabIndex = 42
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(580, 398)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(245, 12)
        Me.Label11.TabIndex = 63
        Me.Label11.Text = "请勾选要注册的图片处理功能列表(建设中)："
        '
        'ChListMedia
        '
        Me.ChListMedia.Enabled = False
        Me.ChListMedia.FormattingEnabled = True
        Me.ChListMedia.Items.AddRange(New Object() {"1.视频分辨率、时间轴裁剪", "2.视频文字、图片、音频、视频水印", "3.视频合并", "4.视频音频合并", "5.视频转换", "6.视频压缩", "7.视频字幕", "8.视频组合", "9.视频画中画", "10.视频分割", "11.视频加广告", "12.视频封面", "13.视频排重", "14.视频变速", "16.音频裁剪", "17.音频转换", "15.音频变调", "...建设中(请参见主页的音视频相关)"})
        Me.ChListMedia.Location = New System.Drawing.Point(577, 499)
        Me.ChListMedia.Name = "ChListMedia"
        Me.ChListMedia.Size = New System.Drawing.Size(236, 84)
        Me.ChListMedia.TabIndex = 42
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(580, 484)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(257, 12)
        Me.Label12.TabIndex = 63
        Me.Label12.Text = "请勾选要注册的音视频处理功能列表(建设中)："
        '
        'ChCAD
        '
        Me.ChCAD.AutoSize = True
        Me.ChCAD.Enabled = False
        Me.ChCAD.Location = New System.Drawing.Point(250, 67)
        Me.ChCAD.Name = "ChCAD"
        Me.ChCAD.Size = New System.Drawing.Size(42, 16)
        Me.ChCAD.TabIndex = 46
        Me.ChCAD.Text = "CAD"
        Me.ChCAD.UseVisualStyleBackColor = True
        '
        'ChImg
        '
        Me.ChImg.AutoSize = True
        Me.ChImg.Enabled = False
        Me.ChImg.Location = New System.Drawing.Point(298, 67)
        Me.ChImg.Name = "ChImg"
        Me.ChImg.Size = New System.Drawing.Size(60, 16)
        Me.ChImg.TabIndex = 46
        Me.ChImg.Text = "图片类"
        Me.ChImg.UseVisualStyleBackColor = True
        '
        'ChMedia
        '
        Me.ChMedia.AutoSize = True
        Me.ChMedia.Enabled = False
        Me.ChMedia.Location = New System.Drawing.Point(364, 67)
        Me.ChMedia.Name = "ChMedia"
        Me.ChMedia.Size = New System.Drawing.Size(60, 16)
        Me.ChMedia.TabIndex = 46
        Me.ChMedia.Text = "音视频"
        Me.ChMedia.UseVisualStyleBackColor = True
        '
        'ChListComplex
        '
        Me.ChListComplex.Enabled = False
        Me.ChListComplex.FormattingEnabled = True
        Me.ChListComplex.Items.AddRange(New Object() {"1.文件批量处理通用设置", "...待扩展或者定制的功能", "...建设中(请参见文件批量处理百宝箱)..."})
        Me.ChListComplex.Location = New System.Drawing.Point(573, 303)
        Me.ChListComplex.Name = "ChListComplex"
        Me.ChListComplex.Size = New System.Drawing.Size(236, 84)
        Me.ChListComplex.TabIndex = 65
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(576, 287)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(245, 12)
        Me.Label13.TabIndex = 63
        Me.Label13.Text = "请勾选要注册的其他综合功能列表(建设中)："
        '
        'ChComplex
        '
        Me.ChComplex.AutoSize = True
        Me.ChComplex.Enabled = False
        Me.ChComplex.Location = New System.Drawing.Point(428, 67)
        Me.ChComplex.Name = "ChComplex"
        Me.ChComplex.Size = New System.Drawing.Size(48, 16)
        Me.ChComplex.TabIndex = 66
        Me.ChComplex.Text = "综合"
        Me.ChComplex.UseVisualStyleBackColor = True
        '
        'FReg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(821, 594)
        Me.Controls.Add(Me.ChComplex)
        Me.Controls.Add(Me.ChListComplex)
        Me.Controls.Add(Me.ChCommon)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.WB)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.ChNewReg)
        Me.Controls.Add(Me.BRecover)
        Me.Controls.Add(Me.BNewReg)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TPassword)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TUser)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LTotal)
        Me.Controls.Add(Me.LPrice)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ChTxt)
        Me.Controls.Add(Me.ChPdf)
        Me.Controls.Add(Me.ChMedia)
        Me.Controls.Add(Me.ChImg)
        Me.Controls.Add(Me.ChCAD)
        Me.Controls.Add(Me.ChExcel)
        Me.Controls.Add(Me.ChPPT)
        Me.Controls.Add(Me.ChWord)
        Me.Controls.Add(Me.ChListExcel)
        Me.Controls.Add(Me.GrpRegType)
        Me.Controls.Add(Me.ChListPdf)
        Me.Controls.Add(Me.ChListPPT)
        Me.Controls.Add(Me.ChListMedia)
        Me.Controls.Add(Me.ChListIMg)
        Me.Controls.Add(Me.ChListCAD)
        Me.Controls.Add(Me.ChListTxt)
        Me.Controls.Add(Me.ChListWord)
        Me.Controls.Add(Me.CmbUsers)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(829, 628)
        Me.MinimumSize = New System.Drawing.Size(829, 628)
        Me.Name = "FReg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "亿彩Word文档批量高速处理大师——注册"
        Me.GrpRegType.ResumeLayout(False)
        Me.GrpRegType.PerformLayout()
        CType(Me.NNum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChListWord As System.Windows.Forms.CheckedListBox
    Friend WithEvents GrpRegType As System.Windows.Forms.GroupBox
    Friend WithEvents RMonth As System.Windows.Forms.RadioButton
    Friend WithEvents RHalf As System.Windows.Forms.RadioButton
    Friend WithEvents RYear As System.Windows.Forms.RadioButton
    Friend WithEvents RLong As System.Windows.Forms.RadioButton
    Friend WithEvents RModel As System.Windows.Forms.RadioButton
    Friend WithEvents ChWord As System.Windows.Forms.CheckBox
    Friend WithEvents ChPPT As System.Windows.Forms.CheckBox
    Friend WithEvents ChExcel As System.Windows.Forms.CheckBox
    Friend WithEvents ChPdf As System.Windows.Forms.CheckBox
    Friend WithEvents ChTxt As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChListPPT As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ChListPdf As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChListExcel As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ChListTxt As System.Windows.Forms.CheckedListBox
    Friend WithEvents CmbModel As System.Windows.Forms.ComboBox
    Friend WithEvents LPrice As System.Windows.Forms.Label
    Friend WithEvents LTotal As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TUser As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BNewReg As System.Windows.Forms.Button
    Friend WithEvents BRecover As System.Windows.Forms.Button
    Friend WithEvents ChNewReg As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ChOffline As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents WB As System.Windows.Forms.WebBrowser
    Friend WithEvents ChAny As System.Windows.Forms.CheckBox
    Friend WithEvents ChLowVer As System.Windows.Forms.CheckBox
    Friend WithEvents CmbUsers As System.Windows.Forms.ComboBox
    Friend WithEvents LNum As System.Windows.Forms.Label
    Friend WithEvents NNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ChListCAD As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListIMg As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ChListMedia As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ChCAD As System.Windows.Forms.CheckBox
    Friend WithEvents ChImg As System.Windows.Forms.CheckBox
    Friend WithEvents ChMedia As System.Windows.Forms.CheckBox
    Friend WithEvents ChCommon As System.Windows.Forms.CheckBox
    Friend WithEvents ChListComplex As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ChComplex As System.Windows.Forms.CheckBox
End Class
