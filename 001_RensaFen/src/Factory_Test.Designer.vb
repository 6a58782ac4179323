<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Factory_Test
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
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DescriptionCombo = New System.Windows.Forms.ComboBox()
        Me.SerialLabel = New System.Windows.Forms.Label()
        Me.SerialCombo = New System.Windows.Forms.ComboBox()
        Me.SettingButton = New System.Windows.Forms.Button()
        Me.TestButton = New System.Windows.Forms.Button()
        Me.FtRichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 15)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(62, 12)
        Me.DescriptionLabel.TabIndex = 5
        Me.DescriptionLabel.Text = "Description:"
        '
        'DescriptionCombo
        '
        Me.DescriptionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DescriptionCombo.FormattingEnabled = True
        Me.DescriptionCombo.Location = New System.Drawing.Point(100, 12)
        Me.DescriptionCombo.Name = "DescriptionCombo"
        Me.DescriptionCombo.Size = New System.Drawing.Size(162, 20)
        Me.DescriptionCombo.TabIndex = 1
        '
        'SerialLabel
        '
        Me.SerialLabel.AutoSize = True
        Me.SerialLabel.Location = New System.Drawing.Point(12, 43)
        Me.SerialLabel.Name = "SerialLabel"
        Me.SerialLabel.Size = New System.Drawing.Size(76, 12)
        Me.SerialLabel.TabIndex = 6
        Me.SerialLabel.Text = "Serial Number:"
        '
        'SerialCombo
        '
        Me.SerialCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SerialCombo.FormattingEnabled = True
        Me.SerialCombo.Location = New System.Drawing.Point(100, 40)
        Me.SerialCombo.Name = "SerialCombo"
        Me.SerialCombo.Size = New System.Drawing.Size(162, 20)
        Me.SerialCombo.TabIndex = 2
        '
        'SettingButton
        '
        Me.SettingButton.Location = New System.Drawing.Point(268, 10)
        Me.SettingButton.Name = "SettingButton"
        Me.SettingButton.Size = New System.Drawing.Size(81, 25)
        Me.SettingButton.TabIndex = 0
        Me.SettingButton.Text = "Setting File..."
        Me.SettingButton.UseVisualStyleBackColor = True
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(268, 38)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(81, 25)
        Me.TestButton.TabIndex = 3
        Me.TestButton.Text = "&Test"
        Me.TestButton.UseVisualStyleBackColor = True
        '
        'FtRichTextBox1
        '
        Me.FtRichTextBox1.BackColor = System.Drawing.SystemColors.Window
        Me.FtRichTextBox1.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.FtRichTextBox1.Location = New System.Drawing.Point(12, 72)
        Me.FtRichTextBox1.Name = "FtRichTextBox1"
        Me.FtRichTextBox1.ReadOnly = True
        Me.FtRichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.FtRichTextBox1.Size = New System.Drawing.Size(337, 137)
        Me.FtRichTextBox1.TabIndex = 4
        Me.FtRichTextBox1.Text = ""
        '
        'Factory_Test
        '
        Me.AcceptButton = Me.TestButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(361, 221)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.DescriptionCombo)
        Me.Controls.Add(Me.SerialLabel)
        Me.Controls.Add(Me.SerialCombo)
        Me.Controls.Add(Me.SettingButton)
        Me.Controls.Add(Me.TestButton)
        Me.Controls.Add(Me.FtRichTextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Factory_Test"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DC6688SLP-USB Factory Testing"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents DescriptionCombo As System.Windows.Forms.ComboBox
    Public WithEvents SerialLabel As System.Windows.Forms.Label
    Public WithEvents SerialCombo As System.Windows.Forms.ComboBox
    Public WithEvents SettingButton As System.Windows.Forms.Button
    Public WithEvents TestButton As System.Windows.Forms.Button
    Public WithEvents FtRichTextBox1 As System.Windows.Forms.RichTextBox
    Public WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
