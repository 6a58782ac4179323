<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class File_Inform
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FmRichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'FmRichTextBox1
        '
        Me.FmRichTextBox1.BackColor = System.Drawing.SystemColors.Window
        Me.FmRichTextBox1.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.FmRichTextBox1.Location = New System.Drawing.Point(12, 12)
        Me.FmRichTextBox1.Name = "FmRichTextBox1"
        Me.FmRichTextBox1.ReadOnly = True
        Me.FmRichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.FmRichTextBox1.Size = New System.Drawing.Size(337, 328)
        Me.FmRichTextBox1.TabIndex = 6
        Me.FmRichTextBox1.Text = ""
        '
        'File_Inform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(361, 352)
        Me.Controls.Add(Me.FmRichTextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "File_Inform"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Firmware File Information"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents FmRichTextBox1 As System.Windows.Forms.RichTextBox
End Class
