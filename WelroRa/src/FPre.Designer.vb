<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPre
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
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FPre))
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.LPre = New System.Windows.Forms.Label
		Me.NPage = New System.Windows.Forms.NumericUpDown
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.BManNext = New System.Windows.Forms.Button
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.NPage, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'PictureBox1
		'
		Me.PictureBox1.Location = New System.Drawing.Point(2, 1)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(673, 804)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PictureBox1.TabIndex = 0
		Me.PictureBox1.TabStop = False
		Me.ToolTip1.SetToolTip(Me.PictureBox1, "鼠标框选指定页面裁剪的百分比，或者指定文字添加的起点坐标")
		'
		'LPre
		'
		Me.LPre.BackColor = System.Drawing.Color.Transparent
		Me.LPre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.LPre.ForeColor = System.Drawing.Color.Red
		Me.LPre.Location = New System.Drawing.Point(226, 243)
		Me.LPre.Name = "LPre"
		Me.LPre.Size = New System.Drawing.Size(180, 164)
		Me.LPre.TabIndex = 1
		'
		'NPage
		'
		Me.NPage.Location = New System.Drawing.Point(19, 8)
		Me.NPage.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
		Me.NPage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.NPage.Name = "NPage"
		Me.NPage.Size = New System.Drawing.Size(45, 21)
		Me.NPage.TabIndex = 2
		Me.NPage.ThousandsSeparator = True
		Me.NPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'ToolTip1
		'
		Me.ToolTip1.ToolTipTitle = "预览哪页"
		'
		'BManNext
		'
		Me.BManNext.BackColor = System.Drawing.Color.Lime
		Me.BManNext.Location = New System.Drawing.Point(70, 8)
		Me.BManNext.Name = "BManNext"
		Me.BManNext.Size = New System.Drawing.Size(72, 23)
		Me.BManNext.TabIndex = 3
		Me.BManNext.Text = "下一张"
		Me.ToolTip1.SetToolTip(Me.BManNext, "手动模式下，确定好裁剪预览区之后，单击以裁剪并继续下一张循环操作")
		Me.BManNext.UseVisualStyleBackColor = False
		Me.BManNext.Visible = False
		'
		'FPre
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(681, 671)
		Me.Controls.Add(Me.BManNext)
		Me.Controls.Add(Me.NPage)
		Me.Controls.Add(Me.LPre)
		Me.Controls.Add(Me.PictureBox1)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "FPre"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Pdf页面裁剪边线预览(拖动鼠标框选)；Pdf页面添加文字坐标指定预览"
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.NPage, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents LPre As System.Windows.Forms.Label
	Friend WithEvents NPage As System.Windows.Forms.NumericUpDown
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents BManNext As System.Windows.Forms.Button
End Class
