<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProductInfoDialog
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
	Public WithEvents PDInfo1 As System.Windows.Forms.TreeView
	Public WithEvents ProdInfoTimer1 As System.Windows.Forms.Timer
	Public WithEvents CloseButton As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProductInfoDialog))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me.PDInfo1 = New System.Windows.Forms.TreeView()
Me.ProdInfoTimer1 = New System.Windows.Forms.Timer(Me.components)
Me.CloseButton = New System.Windows.Forms.Button()
Me.StatusRTB1 = New System.Windows.Forms.RichTextBox()
Me.SuspendLayout()
'
'PDInfo1
'
Me.PDInfo1.LabelEdit = True
Me.PDInfo1.Location = New System.Drawing.Point(16, 16)
Me.PDInfo1.Name = "PDInfo1"
Me.PDInfo1.Size = New System.Drawing.Size(273, 297)
Me.PDInfo1.TabIndex = 1
'
'ProdInfoTimer1
'
Me.ProdInfoTimer1.Interval = 50
'
'CloseButton
'
Me.CloseButton.BackColor = System.Drawing.SystemColors.Control
Me.CloseButton.Cursor = System.Windows.Forms.Cursors.Default
Me.CloseButton.ForeColor = System.Drawing.SystemColors.ControlText
Me.CloseButton.Location = New System.Drawing.Point(208, 328)
Me.CloseButton.Name = "CloseButton"
Me.CloseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CloseButton.Size = New System.Drawing.Size(81, 25)
Me.CloseButton.TabIndex = 0
Me.CloseButton.Text = "Close"
Me.CloseButton.UseVisualStyleBackColor = False
'
'StatusRTB1
'
Me.StatusRTB1.Location = New System.Drawing.Point(16, 319)
Me.StatusRTB1.Name = "StatusRTB1"
Me.StatusRTB1.Size = New System.Drawing.Size(190, 73)
Me.StatusRTB1.TabIndex = 2
Me.StatusRTB1.Text = ""
'
'ProductInfoDialog
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
Me.AutoSize = True
Me.BackColor = System.Drawing.SystemColors.Control
Me.ClientSize = New System.Drawing.Size(305, 399)
Me.Controls.Add(Me.StatusRTB1)
Me.Controls.Add(Me.PDInfo1)
Me.Controls.Add(Me.CloseButton)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.Location = New System.Drawing.Point(196, 136)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "ProductInfoDialog"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.ShowInTaskbar = False
Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
Me.Text = "Product Information"
Me.ResumeLayout(False)

End Sub
	Friend WithEvents StatusRTB1 As System.Windows.Forms.RichTextBox
#End Region 
End Class
