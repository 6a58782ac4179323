<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenProject2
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
        Me.SourceBox = New System.Windows.Forms.GroupBox()
        Me.StoredPathRadio = New System.Windows.Forms.RadioButton()
        Me.ProjectFolderRadio = New System.Windows.Forms.RadioButton()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SourceBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'SourceBox
        '
        Me.SourceBox.Controls.Add(Me.StoredPathRadio)
        Me.SourceBox.Controls.Add(Me.ProjectFolderRadio)
        Me.SourceBox.Location = New System.Drawing.Point(12, 12)
        Me.SourceBox.Name = "SourceBox"
        Me.SourceBox.Size = New System.Drawing.Size(337, 73)
        Me.SourceBox.TabIndex = 1
        Me.SourceBox.TabStop = False
        Me.SourceBox.Text = "Open the program, data and custom files"
        '
        'StoredPathRadio
        '
        Me.StoredPathRadio.AutoSize = True
        Me.StoredPathRadio.Location = New System.Drawing.Point(16, 20)
        Me.StoredPathRadio.Name = "StoredPathRadio"
        Me.StoredPathRadio.Size = New System.Drawing.Size(200, 16)
        Me.StoredPathRadio.TabIndex = 0
        Me.StoredPathRadio.TabStop = True
        Me.StoredPathRadio.Text = "from the paths saved in the project"
        Me.StoredPathRadio.UseVisualStyleBackColor = True
        '
        'ProjectFolderRadio
        '
        Me.ProjectFolderRadio.AutoSize = True
        Me.ProjectFolderRadio.Location = New System.Drawing.Point(16, 44)
        Me.ProjectFolderRadio.Name = "ProjectFolderRadio"
        Me.ProjectFolderRadio.Size = New System.Drawing.Size(200, 16)
        Me.ProjectFolderRadio.TabIndex = 1
        Me.ProjectFolderRadio.Text = "from the folder of the project file"
        Me.ProjectFolderRadio.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(268, 96)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(81, 25)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'OpenProject2
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(361, 133)
        Me.Controls.Add(Me.SourceBox)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OpenProject2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Open Project (Version 4.9.0)"
        Me.SourceBox.ResumeLayout(False)
        Me.SourceBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents SourceBox As System.Windows.Forms.GroupBox
    Public WithEvents StoredPathRadio As System.Windows.Forms.RadioButton
    Public WithEvents ProjectFolderRadio As System.Windows.Forms.RadioButton
    Public WithEvents OKButton As System.Windows.Forms.Button
End Class
