<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

#Region "全局变量定义"
    ''' <summary>
    ''' Fields declared with Dim here are private to each form instance, so a new FLogin starts with
    ''' every flag False and every counter at zero.
    ''' </summary>
    Dim Sum As Int64
    Dim BanRepeat As Boolean
    Dim haslgout As Boolean
    Dim AutoCh As Boolean, UpMode As Boolean
    Dim Iligaltry As Integer = 0
    Dim HasBan As Boolean, HasExpired As Boolean, NeedCharge As Boolean
#End Region

    ''' <summary>
    ''' InitializeComponent must run first because every control field stays Nothing until it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Both timers and the tooltip were created with this container, so disposing it stops
            ' them; the Nothing check covers a form where InitializeComponent never assigned it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form releases its handle and child controls even if
            ' disposing the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLogin))
        Me.BRecover = New System.Windows.Forms.Button()
        Me.BNewReg = New System.Windows.Forms.Button()
        Me.TPassword = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TUser = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BCharge = New System.Windows.Forms.Button()
        Me.LState = New System.Windows.Forms.Label()
        Me.LInfo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TCardNo = New System.Windows.Forms.TextBox()
        Me.ChOffline = New System.Windows.Forms.Label()
        Me.GrpRegType = New System.Windows.Forms.Label()
        Me.LPrice = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BChange = New System.Windows.Forms.Button()
        Me.LNow = New System.Windows.Forms.Label()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.BNReg = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChOneDay = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.WB = New System.Windows.Forms.WebBrowser()
        Me.ChQRCode = New System.Windows.Forms.CheckBox()
        Me.LCharge = New System.Windows.Forms.Label()
        Me.ChNewType = New System.Windows.Forms.CheckBox()
        Me.ChPub = New System.Windows.Forms.CheckBox()
        Me.BCmdCharge = New System.Windows.Forms.Button()
        Me.LAutoChargTip = New System.Windows.Forms.Label()
        Me.FO = New System.Windows.Forms.OpenFileDialog()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BRecover
        '
        Me.BRecover.Enabled = False
        Me.BRecover.Location = New System.Drawing.Point(356, 4)
        Me.BRecover.Name = "BRecover"
        Me.BRecover.Size = New System.Drawing.Size(91, 29)
        Me.BRecover.TabIndex = 64
        Me.BRecover.Tag = ""
        Me.BRecover.Text = "找回密码(&R)"
        Me.BRecover.UseVisualStyleBackColor = True
        '
        'BNewReg
        '
        Me.BNewReg.BackColor = System.Drawing.Color.Lime
        Me.BNewReg.Enabled = False
        Me.BNewReg.Location = New System.Drawing.Point(183, 5)
        Me.BNewReg.Name = "BNewReg"
        Me.BNewReg.Size = New System.Drawing.Size(79, 29)
        Me.BNewReg.TabIndex = 63
        Me.BNewReg.Text = "登 录(&L)"
        Me.BNewReg.UseVisualStyleBackColor = False
        '
        'TPassword
        '
        Me.TPassword.Location = New System.Drawing.Point(80, 38)
        Me.TPassword.MaxLength = 30
        Me.TPassword.Name = "TPassword"
        Me.TPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TPassword.Size = New System.Drawing.Size(97, 21)
        Me.TPassword.TabIndex = 62
        Me.TPassword.Tag = ".dll"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 40)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 12)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "密    码："
        '
        'TUser
        '
        Me.TUser.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TUser.Location = New System.Drawing.Point(80, 11)
        Me.TUser.MaxLength = 30
        Me.TUser.Name = "TUser"
        Me.TUser.Size = New System.Drawing.Size(97, 21)
        Me.TUser.TabIndex = 60
        Me.TUser.Tag = "DCDocBatDoErrDetector"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 12)
        Me.Label6.TabIndex = 59
        Me.Label6.Tag = "http://www.bribedex.example/kma/downs/AutoReg/Charge.php?user="
        Me.Label6.Text = "用 户 名："
        '
        'BCharge
        '
        Me.BCharge.BackColor = System.Drawing.Color.Gold
        Me.BCharge.Enabled = False
        Me.BCharge.Location = New System.Drawing.Point(183, 38)
        Me.BCharge.Name = "BCharge"
        Me.BCharge.Size = New System.Drawing.Size(167, 29)
        Me.BCharge.TabIndex = 65
        Me.BCharge.Tag = ".exe"
        Me.BCharge.Text = "充 值(&C)"
        Me.BCharge.UseVisualStyleBackColor = False
        '
        'LState
        '
        Me.LState.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.LState.ForeColor = System.Drawing.Color.Navy
        Me.LState.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.LState.Location = New System.Drawing.Point(14, 103)
        Me.LState.Name = "LState"
        Me.LState.Size = New System.Drawing.Size(433, 69)
        Me.LState.TabIndex = 66
        Me.LState.Text = "状态：未登录"
        Me.LState.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LInfo
        '
        Me.LInfo.AutoSize = True
        Me.LInfo.Location = New System.Drawing.Point(14, 192)
        Me.LInfo.Name = "LInfo"
        Me.LInfo.Size = New System.Drawing.Size(437, 12)
        Me.LInfo.TabIndex = 67
        Me.LInfo.Text = "一机一码；技术咨询与支持，售前/售后服务，请联系：QQ10000001/10000002。"
        Me.LInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 77)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 68
        Me.Label1.Tag = "给火星?-"
        Me.Label1.Text = "充值卡号："
        '
        'TCardNo
        '
        Me.TCardNo.Enabled = False
        Me.TCardNo.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TCardNo.Location = New System.Drawing.Point(80, 74)
        Me.TCardNo.MaxLength = 30
        Me.TCardNo.Name = "TCardNo"
        Me.TCardNo.Size = New System.Drawing.Size(182, 21)
        Me.TCardNo.TabIndex = 69
        Me.TCardNo.Tag = "GerOk.txt"
        '
        'ChOffline
        '
        Me.ChOffline.AutoSize = True
        Me.ChOffline.Location = New System.Drawing.Point(466, 258)
        Me.ChOffline.Name = "ChOffline"
        Me.ChOffline.Size = New System.Drawing.Size(59, 12)
        Me.ChOffline.TabIndex = 70
        Me.ChOffline.Tag = "ProgramInfos"
        Me.ChOffline.Text = "ChOffline"
        Me.ChOffline.Visible = False
        '
        'GrpRegType
        '
        Me.GrpRegType.AutoSize = True
        Me.GrpRegType.Location = New System.Drawing.Point(533, 258)
        Me.GrpRegType.Name = "GrpRegType"
        Me.GrpRegType.Size = New System.Drawing.Size(65, 12)
        Me.GrpRegType.TabIndex = 71
        Me.GrpRegType.Tag = ".docx"
        Me.GrpRegType.Text = "GrpRegType"
        Me.GrpRegType.Visible = False
        '
        'LPrice
        '
        Me.LPrice.AutoSize = True
        Me.LPrice.Location = New System.Drawing.Point(469, 277)
        Me.LPrice.Name = "LPrice"
        Me.LPrice.Size = New System.Drawing.Size(41, 12)
        Me.LPrice.TabIndex = 72
        Me.LPrice.Tag = ".dll"
        Me.LPrice.Text = "LPrice"
        Me.LPrice.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'BChange
        '
        Me.BChange.Enabled = False
        Me.BChange.Location = New System.Drawing.Point(268, 69)
        Me.BChange.Name = "BChange"
        Me.BChange.Size = New System.Drawing.Size(123, 29)
        Me.BChange.TabIndex = 73
        Me.BChange.Text = "更换注册类型(&N...)"
        Me.BChange.UseVisualStyleBackColor = True
        '
        'LNow
        '
        Me.LNow.Location = New System.Drawing.Point(12, 174)
        Me.LNow.Name = "LNow"
        Me.LNow.Size = New System.Drawing.Size(232, 18)
        Me.LNow.TabIndex = 74
        Me.LNow.Tag = "当前时间："
        Me.LNow.Text = "当前时间："
        Me.LNow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 1000
        Me.Timer2.Tag = "0"
        '
        'BNReg
        '
        Me.BNReg.Enabled = False
        Me.BNReg.Location = New System.Drawing.Point(262, 5)
        Me.BNReg.Name = "BNReg"
        Me.BNReg.Size = New System.Drawing.Size(88, 27)
        Me.BNReg.TabIndex = 75
        Me.BNReg.Tag = "gallario"
        Me.BNReg.Text = "重新注册(&N)"
        Me.ToolTip1.SetToolTip(Me.BNReg, "如果用户名为默认的mkw和默认密码，" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "请重新注册为自己的")
        Me.BNReg.UseVisualStyleBackColor = True
        '
        'ChOneDay
        '
        Me.ChOneDay.AutoSize = True
        Me.ChOneDay.Location = New System.Drawing.Point(268, 236)
        Me.ChOneDay.Name = "ChOneDay"
        Me.ChOneDay.Size = New System.Drawing.Size(108, 16)
        Me.ChOneDay.TabIndex = 85
        Me.ChOneDay.Text = "1天卡(￥20/天)"
        Me.ToolTip1.SetToolTip(Me.ChOneDay, "如想自助充值，若冲1一天卡，请勾选本选项")
        Me.ChOneDay.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(314, 177)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 12)
        Me.Label2.TabIndex = 80
        Me.Label2.Text = "支持天卡，￥20/天"
        Me.ToolTip1.SetToolTip(Me.Label2, "权当您请他人为您干一天活")
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(26, 216)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(195, 210)
        Me.PictureBox1.TabIndex = 76
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.InitialImage = CType(resources.GetObject("PictureBox2.InitialImage"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(227, 216)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(194, 210)
        Me.PictureBox2.TabIndex = 76
        Me.PictureBox2.TabStop = False
        '
        'WB
        '
        Me.WB.Location = New System.Drawing.Point(884, 44)
        Me.WB.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(442, 417)
        Me.WB.TabIndex = 77
        '
        'ChQRCode
        '
        Me.ChQRCode.AutoSize = True
        Me.ChQRCode.Location = New System.Drawing.Point(358, 44)
        Me.ChQRCode.Name = "ChQRCode"
        Me.ChQRCode.Size = New System.Drawing.Size(96, 16)
        Me.ChQRCode.TabIndex = 78
        Me.ChQRCode.Tag = "1"
        Me.ChQRCode.Text = "我要扫码充值"
        Me.ChQRCode.UseVisualStyleBackColor = True
        '
        'LCharge
        '
        Me.LCharge.AutoSize = True
        Me.LCharge.Location = New System.Drawing.Point(57, 453)
        Me.LCharge.Name = "LCharge"
        Me.LCharge.Size = New System.Drawing.Size(0, 12)
        Me.LCharge.TabIndex = 79
        Me.LCharge.Tag = "http://www.bribedex.example/kma/downs/AutoReg/Charge.php?user=WelroRa&Code=MyCode" & _
            "s&App=WelroRa&year=&MulN=1&Charges=0"
        '
        'ChNewType
        '
        Me.ChNewType.AutoSize = True
        Me.ChNewType.Enabled = False
        Me.ChNewType.Location = New System.Drawing.Point(397, 84)
        Me.ChNewType.Name = "ChNewType"
        Me.ChNewType.Size = New System.Drawing.Size(72, 16)
        Me.ChNewType.TabIndex = 81
        Me.ChNewType.Text = "更换类型"
        Me.ChNewType.UseVisualStyleBackColor = True
        '
        'ChPub
        '
        Me.ChPub.AutoSize = True
        Me.ChPub.BackColor = System.Drawing.Color.Lime
        Me.ChPub.Enabled = False
        Me.ChPub.Location = New System.Drawing.Point(397, 62)
        Me.ChPub.Name = "ChPub"
        Me.ChPub.Size = New System.Drawing.Size(60, 16)
        Me.ChPub.TabIndex = 82
        Me.ChPub.Text = "大众版"
        Me.ChPub.UseVisualStyleBackColor = False
        '
        'BCmdCharge
        '
        Me.BCmdCharge.Location = New System.Drawing.Point(254, 146)
        Me.BCmdCharge.Name = "BCmdCharge"
        Me.BCmdCharge.Size = New System.Drawing.Size(193, 26)
        Me.BCmdCharge.TabIndex = 83
        Me.BCmdCharge.Tag = "主账单详情 扫二码付款 给星 支付成 收款 转账时间 转账 单号|账单详情 gallario 创建时间" & _
            " 交易成功 单号"
        Me.BCmdCharge.Text = "扫码支付成功后我想自助充值..."
        Me.BCmdCharge.UseVisualStyleBackColor = True
        Me.BCmdCharge.Visible = False
        '
        'LAutoChargTip
        '
        Me.LAutoChargTip.BackColor = System.Drawing.Color.Transparent
        Me.LAutoChargTip.Location = New System.Drawing.Point(10, 429)
        Me.LAutoChargTip.Name = "LAutoChargTip"
        Me.LAutoChargTip.Size = New System.Drawing.Size(444, 31)
        Me.LAutoChargTip.TabIndex = 84
        Me.LAutoChargTip.Text = "扫码支付成功后想自助充值的，请保存手机支付成功详情页面截图(不是刚刚支付完成截面" & _
            ")，离线发送给QQ好友后，将截图保存到本机上供自助充值之用"
        Me.LAutoChargTip.Visible = False
        '
        'FO
        '
        Me.FO.FileName = "微信支付成功页面截图.jpg"
        Me.FO.Filter = "截图文件|*.jpg;*.jpeg;*.png;*.bmp"
        Me.FO.Title = "请指定刚刚微信/支付宝支付成功的页面截图文件"
        '
        'FLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 212)
        Me.Controls.Add(Me.ChOneDay)
        Me.Controls.Add(Me.LAutoChargTip)
        Me.Controls.Add(Me.BCmdCharge)
        Me.Controls.Add(Me.ChPub)
        Me.Controls.Add(Me.ChNewType)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LCharge)
        Me.Controls.Add(Me.ChQRCode)
        Me.Controls.Add(Me.WB)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.BNReg)
        Me.Controls.Add(Me.LNow)
        Me.Controls.Add(Me.BChange)
        Me.Controls.Add(Me.LPrice)
        Me.Controls.Add(Me.GrpRegType)
        Me.Controls.Add(Me.ChOffline)
        Me.Controls.Add(Me.TCardNo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LInfo)
        Me.Controls.Add(Me.LState)
        Me.Controls.Add(Me.BCharge)
        Me.Controls.Add(Me.BRecover)
        Me.Controls.Add(Me.BNewReg)
        Me.Controls.Add(Me.TPassword)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TUser)
        Me.Controls.Add(Me.Label6)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(472, 550)
        Me.MinimumSize = New System.Drawing.Size(472, 246)
        Me.Name = "FLogin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "亿彩Word文档批量高速处理大师——登录"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' These are WithEvents fields, so assigning a new control to one moves its Handles-bound event
    ''' handlers to that control.
    ''' </summary>
    Friend WithEvents BRecover As System.Windows.Forms.Button
    Friend WithEvents BNewReg As System.Windows.Forms.Button
    Friend WithEvents TPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TUser As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BCharge As System.Windows.Forms.Button
    Friend WithEvents LState As System.Windows.Forms.Label
    Friend WithEvents LInfo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TCardNo As System.Windows.Forms.TextBox
    Friend WithEvents ChOffline As System.Windows.Forms.Label
    Friend WithEvents GrpRegType As System.Windows.Forms.Label
    Friend WithEvents LPrice As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BChange As System.Windows.Forms.Button
    Friend WithEvents LNow As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents BNReg As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents WB As System.Windows.Forms.WebBrowser
    Friend WithEvents ChQRCode As System.Windows.Forms.CheckBox
    Friend WithEvents LCharge As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ChNewType As System.Windows.Forms.CheckBox
    Friend WithEvents ChPub As System.Windows.Forms.CheckBox
    Friend WithEvents BCmdCharge As System.Windows.Forms.Button
    Friend WithEvents LAutoChargTip As System.Windows.Forms.Label
    Friend WithEvents FO As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ChOneDay As System.Windows.Forms.CheckBox

End Class
