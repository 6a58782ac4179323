<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomInfoDialog
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents RtbCompareCS As System.Windows.Forms.RichTextBox
	Public WithEvents ChkCompareCS As System.Windows.Forms.CheckBox
	Public WithEvents VoltageTextBox As System.Windows.Forms.TextBox
	Public WithEvents CustomInfoRichTextBox1 As System.Windows.Forms.RichTextBox
	Public WithEvents ReloadFileButton As System.Windows.Forms.Button
	Public WithEvents CloseButton As System.Windows.Forms.Button
	Public WithEvents RunButton As System.Windows.Forms.Button
	Public WithEvents VoltageLabel As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.RtbCompareCS = New System.Windows.Forms.RichTextBox
		Me.ChkCompareCS = New System.Windows.Forms.CheckBox
		Me.VoltageTextBox = New System.Windows.Forms.TextBox
		Me.CustomInfoRichTextBox1 = New System.Windows.Forms.RichTextBox
		Me.ReloadFileButton = New System.Windows.Forms.Button
		Me.CloseButton = New System.Windows.Forms.Button
		Me.RunButton = New System.Windows.Forms.Button
		Me.VoltageLabel = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.RtbCompareCS.BackColor = System.Drawing.SystemColors.Window
		Me.RtbCompareCS.Font = New System.Drawing.Font("Arial", 9.0!)
		Me.RtbCompareCS.Location = New System.Drawing.Point(16, 72)
		Me.RtbCompareCS.Name = "RtbCompareCS"
		Me.RtbCompareCS.ReadOnly = True
		Me.RtbCompareCS.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.RtbCompareCS.Size = New System.Drawing.Size(129, 65)
		Me.RtbCompareCS.TabIndex = 7
		Me.RtbCompareCS.Text = ""
		Me.RtbCompareCS.Visible = False
		Me.ChkCompareCS.BackColor = System.Drawing.SystemColors.Control
		Me.ChkCompareCS.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkCompareCS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkCompareCS.Location = New System.Drawing.Point(16, 48)
		Me.ChkCompareCS.Name = "ChkCompareCS"
		Me.ChkCompareCS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkCompareCS.Size = New System.Drawing.Size(121, 17)
		Me.ChkCompareCS.TabIndex = 6
		Me.ChkCompareCS.Text = "Compare Checksum"
		Me.ChkCompareCS.UseVisualStyleBackColor = False
		Me.VoltageTextBox.AcceptsReturn = True
		Me.VoltageTextBox.BackColor = System.Drawing.SystemColors.Window
		Me.VoltageTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.VoltageTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.VoltageTextBox.Location = New System.Drawing.Point(272, 392)
		Me.VoltageTextBox.MaxLength = 4
		Me.VoltageTextBox.Name = "VoltageTextBox"
		Me.VoltageTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.VoltageTextBox.Size = New System.Drawing.Size(49, 22)
		Me.VoltageTextBox.TabIndex = 4
		Me.VoltageTextBox.Text = "3.50"
		Me.CustomInfoRichTextBox1.BackColor = System.Drawing.SystemColors.Window
		Me.CustomInfoRichTextBox1.Font = New System.Drawing.Font("Arial", 9.0!)
		Me.CustomInfoRichTextBox1.Location = New System.Drawing.Point(160, 16)
		Me.CustomInfoRichTextBox1.Name = "CustomInfoRichTextBox1"
		Me.CustomInfoRichTextBox1.ReadOnly = True
		Me.CustomInfoRichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
		Me.CustomInfoRichTextBox1.Size = New System.Drawing.Size(185, 369)
		Me.CustomInfoRichTextBox1.TabIndex = 3
		Me.CustomInfoRichTextBox1.Text = ""
		Me.ReloadFileButton.BackColor = System.Drawing.SystemColors.Control
		Me.ReloadFileButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.ReloadFileButton.Enabled = False
		Me.ReloadFileButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ReloadFileButton.Location = New System.Drawing.Point(16, 296)
		Me.ReloadFileButton.Name = "ReloadFileButton"
		Me.ReloadFileButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ReloadFileButton.Size = New System.Drawing.Size(81, 25)
		Me.ReloadFileButton.TabIndex = 0
		Me.ReloadFileButton.Text = "Reload File"
		Me.ReloadFileButton.UseVisualStyleBackColor = False
		Me.CloseButton.BackColor = System.Drawing.SystemColors.Control
		Me.CloseButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.CloseButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CloseButton.Location = New System.Drawing.Point(16, 360)
		Me.CloseButton.Name = "CloseButton"
		Me.CloseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CloseButton.Size = New System.Drawing.Size(81, 25)
		Me.CloseButton.TabIndex = 2
		Me.CloseButton.Text = "&Close"
		Me.CloseButton.UseVisualStyleBackColor = False
		Me.RunButton.BackColor = System.Drawing.SystemColors.Control
		Me.RunButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.RunButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.RunButton.Location = New System.Drawing.Point(16, 328)
		Me.RunButton.Name = "RunButton"
		Me.RunButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RunButton.Size = New System.Drawing.Size(81, 25)
		Me.RunButton.TabIndex = 1
		Me.RunButton.Text = "&Run"
		Me.RunButton.UseVisualStyleBackColor = False
		Me.VoltageLabel.BackColor = System.Drawing.SystemColors.Control
		Me.VoltageLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.VoltageLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.VoltageLabel.Location = New System.Drawing.Point(160, 395)
		Me.VoltageLabel.Name = "VoltageLabel"
		Me.VoltageLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.VoltageLabel.Size = New System.Drawing.Size(185, 17)
		Me.VoltageLabel.TabIndex = 5
		Me.VoltageLabel.Text = "Programming Voltage:                    V"
		Me.AcceptButton = Me.RunButton
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSize = True
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(361, 425)
		Me.Controls.Add(RtbCompareCS)
		Me.Controls.Add(ChkCompareCS)
		Me.Controls.Add(VoltageTextBox)
		Me.Controls.Add(CustomInfoRichTextBox1)
		Me.Controls.Add(ReloadFileButton)
		Me.Controls.Add(CloseButton)
		Me.Controls.Add(RunButton)
		Me.Controls.Add(VoltageLabel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(196, 136)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "CustomInfoDialogDC6688F62SX"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "CustomInfo"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
