<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TV = New System.Windows.Forms.TextBox()
        Me.BLogin = New System.Windows.Forms.Button()
        Me.LReg = New System.Windows.Forms.Label()
        Me.LAbout = New System.Windows.Forms.Label()
        Me.LUpdate = New System.Windows.Forms.Label()
        Me.Ltry = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChBat = New System.Windows.Forms.CheckBox()
        Me.ChReadAndDo = New System.Windows.Forms.CheckBox()
        Me.ChStep = New System.Windows.Forms.CheckBox()
        Me.ChPub = New System.Windows.Forms.CheckBox()
        Me.ChLowVer = New System.Windows.Forms.CheckBox()
        Me.BAddFiles = New System.Windows.Forms.Button()
        Me.BCmdDo = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.NPdfPrePage = New System.Windows.Forms.NumericUpDown()
        Me.BPdfPre = New System.Windows.Forms.Button()
        Me.NPdfCutLeft = New System.Windows.Forms.NumericUpDown()
        Me.NPdfCutTop = New System.Windows.Forms.NumericUpDown()
        Me.NPdfCutRight = New System.Windows.Forms.NumericUpDown()
        Me.NPdfCutBottom = New System.Windows.Forms.NumericUpDown()
        Me.ChBackTouM = New System.Windows.Forms.CheckBox()
        Me.ChBackXLs = New System.Windows.Forms.CheckBox()
        Me.BMoveDir = New System.Windows.Forms.Button()
        Me.LMoveDir = New System.Windows.Forms.Label()
        Me.BMoveFrom = New System.Windows.Forms.Button()
        Me.ChListWord = New System.Windows.Forms.CheckedListBox()
        Me.ChListPPT = New System.Windows.Forms.CheckedListBox()
        Me.ChListPdf = New System.Windows.Forms.CheckedListBox()
        Me.ChListTxT = New System.Windows.Forms.CheckedListBox()
        Me.ChListXls = New System.Windows.Forms.CheckedListBox()
        Me.ChListCAD = New System.Windows.Forms.CheckedListBox()
        Me.ChListImg = New System.Windows.Forms.CheckedListBox()
        Me.ChListMedia = New System.Windows.Forms.CheckedListBox()
        Me.ChListComplex = New System.Windows.Forms.CheckedListBox()
        Me.TVLD = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FO = New System.Windows.Forms.OpenFileDialog()
        Me.FD = New System.Windows.Forms.FolderBrowserDialog()
        CType(Me.NPdfPrePage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfCutLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfCutTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfCutRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NPdfCutBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TV
        '
        Me.TV.Location = New System.Drawing.Point(12, 340)
        Me.TV.Size = New System.Drawing.Size(100, 21)
        Me.TV.Text = "1.0.0|2026-12-15"
        Me.TV.Visible = False
        Me.TV.Name = "TV"
        Me.TV.TabIndex = 0
        '
        'BLogin
        '
        Me.BLogin.Location = New System.Drawing.Point(12, 12)
        Me.BLogin.Size = New System.Drawing.Size(90, 25)
        Me.BLogin.Text = "登录(&L)"
        Me.BLogin.Name = "BLogin"
        Me.BLogin.TabIndex = 1
        '
        'LReg
        '
        Me.LReg.AutoSize = True
        Me.LReg.Location = New System.Drawing.Point(110, 18)
        Me.LReg.Text = "升级会员(双击注册)"
        Me.LReg.Name = "LReg"
        Me.LReg.TabIndex = 2
        '
        'LAbout
        '
        Me.LAbout.AutoSize = True
        Me.LAbout.Location = New System.Drawing.Point(240, 18)
        Me.LAbout.Text = "关于"
        Me.LAbout.Name = "LAbout"
        Me.LAbout.TabIndex = 3
        '
        'LUpdate
        '
        Me.LUpdate.AutoSize = True
        Me.LUpdate.Location = New System.Drawing.Point(290, 18)
        Me.LUpdate.Text = "检查更新"
        Me.LUpdate.Visible = False
        Me.LUpdate.Name = "LUpdate"
        Me.LUpdate.TabIndex = 4
        '
        'Ltry
        '
        Me.Ltry.AutoSize = True
        Me.Ltry.Location = New System.Drawing.Point(360, 18)
        Me.Ltry.Text = "试用中"
        Me.Ltry.Visible = False
        Me.Ltry.Name = "Ltry"
        Me.Ltry.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(420, 18)
        Me.Label1.Text = "状态："
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 6
        '
        'ChBat
        '
        Me.ChBat.AutoSize = True
        Me.ChBat.Enabled = False
        Me.ChBat.Location = New System.Drawing.Point(12, 45)
        Me.ChBat.Text = "批量处理"
        Me.ChBat.Name = "ChBat"
        Me.ChBat.TabIndex = 7
        '
        'ChReadAndDo
        '
        Me.ChReadAndDo.AutoSize = True
        Me.ChReadAndDo.Enabled = False
        Me.ChReadAndDo.Location = New System.Drawing.Point(100, 45)
        Me.ChReadAndDo.Text = "边读边处理"
        Me.ChReadAndDo.Name = "ChReadAndDo"
        Me.ChReadAndDo.TabIndex = 8
        '
        'ChStep
        '
        Me.ChStep.AutoSize = True
        Me.ChStep.Enabled = False
        Me.ChStep.Location = New System.Drawing.Point(200, 45)
        Me.ChStep.Text = "分步处理"
        Me.ChStep.Name = "ChStep"
        Me.ChStep.TabIndex = 9
        '
        'ChPub
        '
        Me.ChPub.AutoSize = True
        Me.ChPub.Location = New System.Drawing.Point(290, 45)
        Me.ChPub.Text = "大众版"
        Me.ChPub.Name = "ChPub"
        Me.ChPub.TabIndex = 10
        '
        'ChLowVer
        '
        Me.ChLowVer.AutoSize = True
        Me.ChLowVer.Location = New System.Drawing.Point(370, 45)
        Me.ChLowVer.Text = "低速版"
        Me.ChLowVer.Name = "ChLowVer"
        Me.ChLowVer.TabIndex = 11
        '
        'BAddFiles
        '
        Me.BAddFiles.Location = New System.Drawing.Point(12, 72)
        Me.BAddFiles.Size = New System.Drawing.Size(90, 25)
        Me.BAddFiles.Text = "添加文件(&A)"
        Me.BAddFiles.Name = "BAddFiles"
        Me.BAddFiles.TabIndex = 12
        '
        'BCmdDo
        '
        Me.BCmdDo.Location = New System.Drawing.Point(110, 72)
        Me.BCmdDo.Size = New System.Drawing.Size(90, 25)
        Me.BCmdDo.Text = "开始处理(&S)"
        Me.BCmdDo.Name = "BCmdDo"
        Me.BCmdDo.TabIndex = 13
        '
        'ListBox1
        '
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(12, 103)
        Me.ListBox1.Size = New System.Drawing.Size(460, 100)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.TabIndex = 14
        '
        'NPdfPrePage
        '
        Me.NPdfPrePage.Location = New System.Drawing.Point(12, 212)
        Me.NPdfPrePage.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.NPdfPrePage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfPrePage.Size = New System.Drawing.Size(50, 21)
        Me.NPdfPrePage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NPdfPrePage.Name = "NPdfPrePage"
        Me.NPdfPrePage.TabIndex = 15
        '
        'BPdfPre
        '
        Me.BPdfPre.Location = New System.Drawing.Point(68, 210)
        Me.BPdfPre.Size = New System.Drawing.Size(100, 25)
        Me.BPdfPre.Text = "Pdf裁剪预览(&P)"
        Me.BPdfPre.Name = "BPdfPre"
        Me.BPdfPre.TabIndex = 16
        '
        'NPdfCutLeft
        '
        Me.NPdfCutLeft.Location = New System.Drawing.Point(176, 212)
        Me.NPdfCutLeft.Size = New System.Drawing.Size(45, 21)
        Me.NPdfCutLeft.Name = "NPdfCutLeft"
        Me.NPdfCutLeft.TabIndex = 17
        '
        'NPdfCutTop
        '
        Me.NPdfCutTop.Location = New System.Drawing.Point(226, 212)
        Me.NPdfCutTop.Size = New System.Drawing.Size(45, 21)
        Me.NPdfCutTop.Name = "NPdfCutTop"
        Me.NPdfCutTop.TabIndex = 18
        '
        'NPdfCutRight
        '
        Me.NPdfCutRight.Location = New System.Drawing.Point(276, 212)
        Me.NPdfCutRight.Size = New System.Drawing.Size(45, 21)
        Me.NPdfCutRight.Name = "NPdfCutRight"
        Me.NPdfCutRight.TabIndex = 19
        '
        'NPdfCutBottom
        '
        Me.NPdfCutBottom.Location = New System.Drawing.Point(326, 212)
        Me.NPdfCutBottom.Size = New System.Drawing.Size(45, 21)
        Me.NPdfCutBottom.Name = "NPdfCutBottom"
        Me.NPdfCutBottom.TabIndex = 20
        '
        'ChBackTouM
        '
        Me.ChBackTouM.AutoSize = True
        Me.ChBackTouM.Location = New System.Drawing.Point(380, 214)
        Me.ChBackTouM.Text = "背景透明"
        Me.ChBackTouM.Name = "ChBackTouM"
        Me.ChBackTouM.TabIndex = 21
        '
        'ChBackXLs
        '
        Me.ChBackXLs.AutoSize = True
        Me.ChBackXLs.Location = New System.Drawing.Point(12, 242)
        Me.ChBackXLs.Text = "背景像素"
        Me.ChBackXLs.Name = "ChBackXLs"
        Me.ChBackXLs.TabIndex = 22
        '
        'BMoveDir
        '
        Me.BMoveDir.Location = New System.Drawing.Point(100, 240)
        Me.BMoveDir.Size = New System.Drawing.Size(90, 25)
        Me.BMoveDir.Text = "归类目标(&D)"
        Me.BMoveDir.Name = "BMoveDir"
        Me.BMoveDir.TabIndex = 23
        '
        'LMoveDir
        '
        Me.LMoveDir.AutoSize = True
        Me.LMoveDir.Location = New System.Drawing.Point(290, 246)
        Me.LMoveDir.Text = ""
        Me.LMoveDir.Name = "LMoveDir"
        Me.LMoveDir.TabIndex = 24
        '
        'BMoveFrom
        '
        Me.BMoveFrom.Location = New System.Drawing.Point(196, 240)
        Me.BMoveFrom.Size = New System.Drawing.Size(90, 25)
        Me.BMoveFrom.Text = "归类整理(&M)"
        Me.BMoveFrom.Name = "BMoveFrom"
        Me.BMoveFrom.TabIndex = 25
        '
        'ChListWord
        '
        Me.ChListWord.FormattingEnabled = True
        Me.ChListWord.Location = New System.Drawing.Point(12, 272)
        Me.ChListWord.Size = New System.Drawing.Size(48, 52)
        Me.ChListWord.Name = "ChListWord"
        Me.ChListWord.TabIndex = 26
        '
        'ChListPPT
        '
        Me.ChListPPT.FormattingEnabled = True
        Me.ChListPPT.Location = New System.Drawing.Point(64, 272)
        Me.ChListPPT.Size = New System.Drawing.Size(48, 52)
        Me.ChListPPT.Name = "ChListPPT"
        Me.ChListPPT.TabIndex = 27
        '
        'ChListPdf
        '
        Me.ChListPdf.FormattingEnabled = True
        Me.ChListPdf.Location = New System.Drawing.Point(116, 272)
        Me.ChListPdf.Size = New System.Drawing.Size(48, 52)
        Me.ChListPdf.Name = "ChListPdf"
        Me.ChListPdf.TabIndex = 28
        '
        'ChListTxT
        '
        Me.ChListTxT.FormattingEnabled = True
        Me.ChListTxT.Location = New System.Drawing.Point(168, 272)
        Me.ChListTxT.Size = New System.Drawing.Size(48, 52)
        Me.ChListTxT.Name = "ChListTxT"
        Me.ChListTxT.TabIndex = 29
        '
        'ChListXls
        '
        Me.ChListXls.FormattingEnabled = True
        Me.ChListXls.Location = New System.Drawing.Point(220, 272)
        Me.ChListXls.Size = New System.Drawing.Size(48, 52)
        Me.ChListXls.Name = "ChListXls"
        Me.ChListXls.TabIndex = 30
        '
        'ChListCAD
        '
        Me.ChListCAD.FormattingEnabled = True
        Me.ChListCAD.Location = New System.Drawing.Point(272, 272)
        Me.ChListCAD.Size = New System.Drawing.Size(48, 52)
        Me.ChListCAD.Name = "ChListCAD"
        Me.ChListCAD.TabIndex = 31
        '
        'ChListImg
        '
        Me.ChListImg.FormattingEnabled = True
        Me.ChListImg.Location = New System.Drawing.Point(324, 272)
        Me.ChListImg.Size = New System.Drawing.Size(48, 52)
        Me.ChListImg.Name = "ChListImg"
        Me.ChListImg.TabIndex = 32
        '
        'ChListMedia
        '
        Me.ChListMedia.FormattingEnabled = True
        Me.ChListMedia.Location = New System.Drawing.Point(376, 272)
        Me.ChListMedia.Size = New System.Drawing.Size(48, 52)
        Me.ChListMedia.Name = "ChListMedia"
        Me.ChListMedia.TabIndex = 33
        '
        'ChListComplex
        '
        Me.ChListComplex.FormattingEnabled = True
        Me.ChListComplex.Location = New System.Drawing.Point(428, 272)
        Me.ChListComplex.Size = New System.Drawing.Size(48, 52)
        Me.ChListComplex.Name = "ChListComplex"
        Me.ChListComplex.TabIndex = 34
        '
        'FO
        '
        Me.FO.Filter = "所有文件|*.*"
        Me.FO.Multiselect = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 336)
        Me.Controls.Add(Me.TV)
        Me.Controls.Add(Me.BLogin)
        Me.Controls.Add(Me.LReg)
        Me.Controls.Add(Me.LAbout)
        Me.Controls.Add(Me.LUpdate)
        Me.Controls.Add(Me.Ltry)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ChBat)
        Me.Controls.Add(Me.ChReadAndDo)
        Me.Controls.Add(Me.ChStep)
        Me.Controls.Add(Me.ChPub)
        Me.Controls.Add(Me.ChLowVer)
        Me.Controls.Add(Me.BAddFiles)
        Me.Controls.Add(Me.BCmdDo)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.NPdfPrePage)
        Me.Controls.Add(Me.BPdfPre)
        Me.Controls.Add(Me.NPdfCutLeft)
        Me.Controls.Add(Me.NPdfCutTop)
        Me.Controls.Add(Me.NPdfCutRight)
        Me.Controls.Add(Me.NPdfCutBottom)
        Me.Controls.Add(Me.ChBackTouM)
        Me.Controls.Add(Me.ChBackXLs)
        Me.Controls.Add(Me.BMoveDir)
        Me.Controls.Add(Me.LMoveDir)
        Me.Controls.Add(Me.BMoveFrom)
        Me.Controls.Add(Me.ChListWord)
        Me.Controls.Add(Me.ChListPPT)
        Me.Controls.Add(Me.ChListPdf)
        Me.Controls.Add(Me.ChListTxT)
        Me.Controls.Add(Me.ChListXls)
        Me.Controls.Add(Me.ChListCAD)
        Me.Controls.Add(Me.ChListImg)
        Me.Controls.Add(Me.ChListMedia)
        Me.Controls.Add(Me.ChListComplex)
        Me.Name = "Form1"
        Me.Text = "亿彩Word文档批量高速处理大师"
        CType(Me.NPdfPrePage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfCutLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfCutTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfCutRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NPdfCutBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TV As System.Windows.Forms.TextBox
    Friend WithEvents BLogin As System.Windows.Forms.Button
    Friend WithEvents LReg As System.Windows.Forms.Label
    Friend WithEvents LAbout As System.Windows.Forms.Label
    Friend WithEvents LUpdate As System.Windows.Forms.Label
    Friend WithEvents Ltry As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChBat As System.Windows.Forms.CheckBox
    Friend WithEvents ChReadAndDo As System.Windows.Forms.CheckBox
    Friend WithEvents ChStep As System.Windows.Forms.CheckBox
    Friend WithEvents ChPub As System.Windows.Forms.CheckBox
    Friend WithEvents ChLowVer As System.Windows.Forms.CheckBox
    Friend WithEvents BAddFiles As System.Windows.Forms.Button
    Friend WithEvents BCmdDo As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents NPdfPrePage As System.Windows.Forms.NumericUpDown
    Friend WithEvents BPdfPre As System.Windows.Forms.Button
    Friend WithEvents NPdfCutLeft As System.Windows.Forms.NumericUpDown
    Friend WithEvents NPdfCutTop As System.Windows.Forms.NumericUpDown
    Friend WithEvents NPdfCutRight As System.Windows.Forms.NumericUpDown
    Friend WithEvents NPdfCutBottom As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChBackTouM As System.Windows.Forms.CheckBox
    Friend WithEvents ChBackXLs As System.Windows.Forms.CheckBox
    Friend WithEvents BMoveDir As System.Windows.Forms.Button
    Friend WithEvents LMoveDir As System.Windows.Forms.Label
    Friend WithEvents BMoveFrom As System.Windows.Forms.Button
    Friend WithEvents ChListWord As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListPPT As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListPdf As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListTxT As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListXls As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListCAD As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListImg As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListMedia As System.Windows.Forms.CheckedListBox
    Friend WithEvents ChListComplex As System.Windows.Forms.CheckedListBox
    Friend WithEvents TVLD As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents FO As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FD As System.Windows.Forms.FolderBrowserDialog
End Class
