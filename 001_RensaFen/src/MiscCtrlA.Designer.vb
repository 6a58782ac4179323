<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiscCtrlA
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
        Me.BoardLabel = New System.Windows.Forms.Label()
        Me.BoardCombo = New System.Windows.Forms.ComboBox()
        Me.RunButton = New System.Windows.Forms.Button()
        Me.MiscRichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'BoardLabel
        '
        Me.BoardLabel.AutoSize = True
        Me.BoardLabel.Location = New System.Drawing.Point(12, 15)
        Me.BoardLabel.Name = "BoardLabel"
        Me.BoardLabel.Size = New System.Drawing.Size(38, 12)
        Me.BoardLabel.TabIndex = 3
        Me.BoardLabel.Text = "Board:"
        '
        'BoardCombo
        '
        Me.BoardCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BoardCombo.FormattingEnabled = True
        Me.BoardCombo.Location = New System.Drawing.Point(60, 12)
        Me.BoardCombo.Name = "BoardCombo"
        Me.BoardCombo.Size = New System.Drawing.Size(202, 20)
        Me.BoardCombo.TabIndex = 0
        '
        'RunButton
        '
        Me.RunButton.Location = New System.Drawing.Point(268, 10)
        Me.RunButton.Name = "RunButton"
        Me.RunButton.Size = New System.Drawing.Size(81, 25)
        Me.RunButton.TabIndex = 1
        Me.RunButton.Text = "&Run"
        Me.RunButton.UseVisualStyleBackColor = True
        '
        'MiscRichTextBox1
        '
        Me.MiscRichTextBox1.BackColor = System.Drawing.SystemColors.Window
        Me.MiscRichTextBox1.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.MiscRichTextBox1.Location = New System.Drawing.Point(12, 44)
        Me.MiscRichTextBox1.Name = "MiscRichTextBox1"
        Me.MiscRichTextBox1.ReadOnly = True
        Me.MiscRichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.MiscRichTextBox1.Size = New System.Drawing.Size(337, 137)
        Me.MiscRichTextBox1.TabIndex = 2
        Me.MiscRichTextBox1.Text = ""
        '
        'MiscCtrlA
        '
        Me.AcceptButton = Me.RunButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(361, 193)
        Me.Controls.Add(Me.BoardLabel)
        Me.Controls.Add(Me.BoardCombo)
        Me.Controls.Add(Me.RunButton)
        Me.Controls.Add(Me.MiscRichTextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MiscCtrlA"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DC6688SLP-USB Production Initialization"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents BoardLabel As System.Windows.Forms.Label
    Public WithEvents BoardCombo As System.Windows.Forms.ComboBox
    Public WithEvents RunButton As System.Windows.Forms.Button
    Public WithEvents MiscRichTextBox1 As System.Windows.Forms.RichTextBox
End Class
