<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FFileMove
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FFileMove))
        Me.ChMoveFile = New System.Windows.Forms.CheckedListBox()
        Me.BMoveFile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LNum = New System.Windows.Forms.Label()
        Me.BView = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LST = New System.Windows.Forms.Label()
        Me.RDel = New System.Windows.Forms.RadioButton()
        Me.RDelToBin = New System.Windows.Forms.RadioButton()
        Me.RMove = New System.Windows.Forms.RadioButton()
        Me.ChAll = New System.Windows.Forms.CheckBox()
        Me.ListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.ListBox2 = New System.Windows.Forms.CheckedListBox()
        Me.ListBox3 = New System.Windows.Forms.CheckedListBox()
        Me.ListBox4 = New System.Windows.Forms.CheckedListBox()
        Me.SuspendLayout
        '
        'ChMoveFile
        '
        Me.ChMoveFile.FormattingEnabled = true
        Me.ChMoveFile.Location = New System.Drawing.Point(10, 60)
        Me.ChMoveFile.Name = "ChMoveFile"
        Me.ChMoveFile.Size = New System.Drawing.Size(316, 484)
        Me.ChMoveFile.TabIndex = 0
        '
        'BMoveFile
        '
        Me.BMoveFile.Location = New System.Drawing.Point(6, 4)
        Me.BMoveFile.Name = "BMoveFile"
        Me.BMoveFile.Size = New System.Drawing.Size(99, 33)
        Me.BMoveFile.TabIndex = 1
        Me.BMoveFile.Text = "处理重复文件"
        Me.BMoveFile.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(626, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(263, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "移动后的同名文件在末尾自动添加(xxx)递增序号"
        '
        'LNum
        '
        Me.LNum.AutoSize = true
        Me.LNum.Location = New System.Drawing.Point(238, 45)
        Me.LNum.Name = "LNum"
        Me.LNum.Size = New System.Drawing.Size(83, 12)
        Me.LNum.TabIndex = 4
        Me.LNum.Text = "同名文件数：0"
        '
        'BView
        '
        Me.BView.Location = New System.Drawing.Point(111, 4)
        Me.BView.Name = "BView"
        Me.BView.Size = New System.Drawing.Size(128, 33)
        Me.BView.TabIndex = 5
        Me.BView.Text = "查看当前文件内容"
        Me.BView.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(8, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "重复文件列表："
        '
        'LST
        '
        Me.LST.AutoSize = true
        Me.LST.Location = New System.Drawing.Point(362, 45)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(143, 12)
        Me.LST.TabIndex = 10
        Me.LST.Text = "状态：重复文件扫描中..."
        '
        'RDel
        '
        Me.RDel.AutoSize = true
        Me.RDel.Location = New System.Drawing.Point(349, 16)
        Me.RDel.Name = "RDel"
        Me.RDel.Size = New System.Drawing.Size(71, 16)
        Me.RDel.TabIndex = 12
        Me.RDel.Text = "删除文件"
        Me.RDel.UseVisualStyleBackColor = true
        '
        'RDelToBin
        '
        Me.RDelToBin.AutoSize = true
        Me.RDelToBin.Checked = true
        Me.RDelToBin.Location = New System.Drawing.Point(433, 16)
        Me.RDelToBin.Name = "RDelToBin"
        Me.RDelToBin.Size = New System.Drawing.Size(95, 16)
        Me.RDelToBin.TabIndex = 13
        Me.RDelToBin.TabStop = true
        Me.RDelToBin.Text = "删除到回收站"
        Me.RDelToBin.UseVisualStyleBackColor = true
        '
        'RMove
        '
        Me.RMove.AutoSize = true
        Me.RMove.Location = New System.Drawing.Point(540, 14)
        Me.RMove.Name = "RMove"
        Me.RMove.Size = New System.Drawing.Size(71, 16)
        Me.RMove.TabIndex = 14
        Me.RMove.Text = "移动文件"
        Me.RMove.UseVisualStyleBackColor = true
        '
        'ChAll
        '
        Me.ChAll.AutoSize = true
        Me.ChAll.Location = New System.Drawing.Point(254, 18)
        Me.ChAll.Name = "ChAll"
        Me.ChAll.Size = New System.Drawing.Size(72, 16)
        Me.ChAll.TabIndex = 15
        Me.ChAll.Text = "处理全部"
        Me.ChAll.UseVisualStyleBackColor = true
        '
        'ListBox1
        '
        Me.ListBox1.Enabled = false
        Me.ListBox1.FormattingEnabled = true
        Me.ListBox1.Location = New System.Drawing.Point(327, 60)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(151, 484)
        Me.ListBox1.TabIndex = 16
        '
        'ListBox2
        '
        Me.ListBox2.Enabled = false
        Me.ListBox2.FormattingEnabled = true
        Me.ListBox2.Location = New System.Drawing.Point(472, 60)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(157, 484)
        Me.ListBox2.TabIndex = 16
        '
        'ListBox3
        '
        Me.ListBox3.Enabled = false
        Me.ListBox3.FormattingEnabled = true
        Me.ListBox3.Location = New System.Drawing.Point(628, 60)
        Me.ListBox3.Name = "ListBox3"
        Me.ListBox3.Size = New System.Drawing.Size(141, 484)
        Me.ListBox3.TabIndex = 16
        '
        'ListBox4
        '
        Me.ListBox4.Enabled = false
        Me.ListBox4.FormattingEnabled = true
        Me.ListBox4.Location = New System.Drawing.Point(766, 60)
        Me.ListBox4.Name = "ListBox4"
        Me.ListBox4.Size = New System.Drawing.Size(383, 484)
        Me.ListBox4.TabIndex = 16
        '
        'FFileMove
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 12!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1150, 544)
        Me.Controls.Add(Me.ListBox4)
        Me.Controls.Add(Me.ListBox3)
        Me.Controls.Add(Me.ListBox2)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.ChAll)
        Me.Controls.Add(Me.RMove)
        Me.Controls.Add(Me.RDelToBin)
        Me.Controls.Add(Me.RDel)
        Me.Controls.Add(Me.LST)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BView)
        Me.Controls.Add(Me.LNum)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BMoveFile)
        Me.Controls.Add(Me.ChMoveFile)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(1158, 578)
        Me.MinimumSize = New System.Drawing.Size(1158, 578)
        Me.Name = "FFileMove"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "文件归类整理同名文件附加处理设置"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents ChMoveFile As System.Windows.Forms.CheckedListBox
    Friend WithEvents BMoveFile As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LNum As System.Windows.Forms.Label
    Friend WithEvents BView As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LST As System.Windows.Forms.Label
    Friend WithEvents RDel As System.Windows.Forms.RadioButton
    Friend WithEvents RDelToBin As System.Windows.Forms.RadioButton
    Friend WithEvents RMove As System.Windows.Forms.RadioButton
    Friend WithEvents ChAll As System.Windows.Forms.CheckBox
    Friend WithEvents ListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListBox4 As System.Windows.Forms.CheckedListBox
End Class
