<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TemplateButton = New System.Windows.Forms.Button()
        Me.CRadio = New System.Windows.Forms.RadioButton()
        Me.ASMRadio = New System.Windows.Forms.RadioButton()
        Me.LabelDevice = New System.Windows.Forms.Label()
        Me.SelectDeviceCombo = New System.Windows.Forms.ComboBox()
        Me.LabelPartNo = New System.Windows.Forms.Label()
        Me.SelectPartNoCombo = New System.Windows.Forms.ComboBox()
        Me.DeviceGroupBox = New System.Windows.Forms.GroupBox()
        Me.LabelFamily = New System.Windows.Forms.Label()
        Me.SelectFamilyCombo = New System.Windows.Forms.ComboBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.SaveFolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ReadyStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OK_StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.NG_StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LangGroupBox = New System.Windows.Forms.GroupBox()
        Me.LblRemark = New System.Windows.Forms.Label()
        Me.CompanyBox1 = New System.Windows.Forms.GroupBox()
        Me.LblRemark2 = New System.Windows.Forms.Label()
        Me.DeviceGroupBox.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.LangGroupBox.SuspendLayout()
        Me.CompanyBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TemplateButton
        '
        Me.TemplateButton.Location = New System.Drawing.Point(157, 20)
        Me.TemplateButton.Name = "TemplateButton"
        Me.TemplateButton.Size = New System.Drawing.Size(103, 25)
        Me.TemplateButton.TabIndex = 8
        Me.TemplateButton.Text = "Keil Template"
        Me.TemplateButton.UseVisualStyleBackColor = True
        '
        'CRadio
        '
        Me.CRadio.AutoSize = True
        Me.CRadio.Location = New System.Drawing.Point(10, 24)
        Me.CRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.CRadio.Name = "CRadio"
        Me.CRadio.Size = New System.Drawing.Size(31, 16)
        Me.CRadio.TabIndex = 6
        Me.CRadio.Text = "C"
        Me.CRadio.UseVisualStyleBackColor = True
        '
        'ASMRadio
        '
        Me.ASMRadio.AutoSize = True
        Me.ASMRadio.Checked = True
        Me.ASMRadio.Location = New System.Drawing.Point(60, 24)
        Me.ASMRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.ASMRadio.Name = "ASMRadio"
        Me.ASMRadio.Size = New System.Drawing.Size(68, 16)
        Me.ASMRadio.TabIndex = 7
        Me.ASMRadio.TabStop = True
        Me.ASMRadio.Text = "Assembly"
        Me.ASMRadio.UseVisualStyleBackColor = True
        '
        'LabelDevice
        '
        Me.LabelDevice.AutoSize = True
        Me.LabelDevice.Location = New System.Drawing.Point(13, 57)
        Me.LabelDevice.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelDevice.Name = "LabelDevice"
        Me.LabelDevice.Size = New System.Drawing.Size(32, 12)
        Me.LabelDevice.TabIndex = 4
        Me.LabelDevice.Text = "Series"
        '
        'SelectDeviceCombo
        '
        Me.SelectDeviceCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectDeviceCombo.FormattingEnabled = True
        Me.SelectDeviceCombo.Location = New System.Drawing.Point(60, 54)
        Me.SelectDeviceCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectDeviceCombo.Name = "SelectDeviceCombo"
        Me.SelectDeviceCombo.Size = New System.Drawing.Size(175, 20)
        Me.SelectDeviceCombo.TabIndex = 3
        '
        'LabelPartNo
        '
        Me.LabelPartNo.AutoSize = True
        Me.LabelPartNo.Location = New System.Drawing.Point(13, 81)
        Me.LabelPartNo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelPartNo.Name = "LabelPartNo"
        Me.LabelPartNo.Size = New System.Drawing.Size(43, 12)
        Me.LabelPartNo.TabIndex = 6
        Me.LabelPartNo.Text = "Part No."
        '
        'SelectPartNoCombo
        '
        Me.SelectPartNoCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectPartNoCombo.FormattingEnabled = True
        Me.SelectPartNoCombo.Location = New System.Drawing.Point(60, 78)
        Me.SelectPartNoCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectPartNoCombo.Name = "SelectPartNoCombo"
        Me.SelectPartNoCombo.Size = New System.Drawing.Size(175, 20)
        Me.SelectPartNoCombo.TabIndex = 5
        '
        'DeviceGroupBox
        '
        Me.DeviceGroupBox.Controls.Add(Me.LabelFamily)
        Me.DeviceGroupBox.Controls.Add(Me.SelectFamilyCombo)
        Me.DeviceGroupBox.Controls.Add(Me.SelectPartNoCombo)
        Me.DeviceGroupBox.Controls.Add(Me.LabelDevice)
        Me.DeviceGroupBox.Controls.Add(Me.LabelPartNo)
        Me.DeviceGroupBox.Controls.Add(Me.SelectDeviceCombo)
        Me.DeviceGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.DeviceGroupBox.Name = "DeviceGroupBox"
        Me.DeviceGroupBox.Size = New System.Drawing.Size(257, 120)
        Me.DeviceGroupBox.TabIndex = 7
        Me.DeviceGroupBox.TabStop = False
        Me.DeviceGroupBox.Text = "Device"
        '
        'LabelFamily
        '
        Me.LabelFamily.AutoSize = True
        Me.LabelFamily.Location = New System.Drawing.Point(13, 33)
        Me.LabelFamily.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelFamily.Name = "LabelFamily"
        Me.LabelFamily.Size = New System.Drawing.Size(37, 12)
        Me.LabelFamily.TabIndex = 7
        Me.LabelFamily.Text = "Family"
        '
        'SelectFamilyCombo
        '
        Me.SelectFamilyCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectFamilyCombo.FormattingEnabled = True
        Me.SelectFamilyCombo.Location = New System.Drawing.Point(60, 30)
        Me.SelectFamilyCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFamilyCombo.Name = "SelectFamilyCombo"
        Me.SelectFamilyCombo.Size = New System.Drawing.Size(175, 20)
        Me.SelectFamilyCombo.TabIndex = 8
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(8, 18)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(236, 15)
        Me.lblVersion.TabIndex = 9
        Me.lblVersion.Text = "Version"
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.ForeColor = System.Drawing.Color.Black
        Me.lblDescription.Location = New System.Drawing.Point(8, 33)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(258, 17)
        Me.lblDescription.TabIndex = 10
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReadyStatusLabel, Me.OK_StatusLabel, Me.NG_StatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 350)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(296, 22)
        Me.StatusStrip1.TabIndex = 13
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ReadyStatusLabel
        '
        Me.ReadyStatusLabel.Name = "ReadyStatusLabel"
        Me.ReadyStatusLabel.Size = New System.Drawing.Size(44, 17)
        Me.ReadyStatusLabel.Text = "Ready"
        Me.ReadyStatusLabel.Visible = False
        '
        'OK_StatusLabel
        '
        Me.OK_StatusLabel.Image = CType(resources.GetObject("OK_StatusLabel.Image"), System.Drawing.Image)
        Me.OK_StatusLabel.Name = "OK_StatusLabel"
        Me.OK_StatusLabel.Size = New System.Drawing.Size(51, 17)
        Me.OK_StatusLabel.Text = " OK !"
        Me.OK_StatusLabel.Visible = False
        '
        'NG_StatusLabel
        '
        Me.NG_StatusLabel.Image = CType(resources.GetObject("NG_StatusLabel.Image"), System.Drawing.Image)
        Me.NG_StatusLabel.Name = "NG_StatusLabel"
        Me.NG_StatusLabel.Size = New System.Drawing.Size(53, 17)
        Me.NG_StatusLabel.Text = " Fail !"
        Me.NG_StatusLabel.Visible = False
        '
        'LangGroupBox
        '
        Me.LangGroupBox.Controls.Add(Me.CRadio)
        Me.LangGroupBox.Controls.Add(Me.TemplateButton)
        Me.LangGroupBox.Controls.Add(Me.ASMRadio)
        Me.LangGroupBox.Enabled = False
        Me.LangGroupBox.Location = New System.Drawing.Point(12, 138)
        Me.LangGroupBox.Name = "LangGroupBox"
        Me.LangGroupBox.Size = New System.Drawing.Size(272, 56)
        Me.LangGroupBox.TabIndex = 12
        Me.LangGroupBox.TabStop = False
        Me.LangGroupBox.Text = "Language type"
        '
        'LblRemark
        '
        Me.LblRemark.AutoSize = True
        Me.LblRemark.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.LblRemark.Location = New System.Drawing.Point(12, 206)
        Me.LblRemark.Name = "LblRemark"
        Me.LblRemark.Size = New System.Drawing.Size(172, 15)
        Me.LblRemark.TabIndex = 14
        Me.LblRemark.Text = "Entry point to start your project:"
        '
        'CompanyBox1
        '
        Me.CompanyBox1.Controls.Add(Me.lblVersion)
        Me.CompanyBox1.Controls.Add(Me.lblDescription)
        Me.CompanyBox1.Location = New System.Drawing.Point(12, 291)
        Me.CompanyBox1.Name = "CompanyBox1"
        Me.CompanyBox1.Size = New System.Drawing.Size(272, 53)
        Me.CompanyBox1.TabIndex = 15
        Me.CompanyBox1.TabStop = False
        Me.CompanyBox1.Text = "About"
        '
        'LblRemark2
        '
        Me.LblRemark2.AutoSize = True
        Me.LblRemark2.Location = New System.Drawing.Point(14, 228)
        Me.LblRemark2.Name = "LblRemark2"
        Me.LblRemark2.Size = New System.Drawing.Size(37, 12)
        Me.LblRemark2.TabIndex = 16
        Me.LblRemark2.Text = "Label1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 372)
        Me.Controls.Add(Me.LblRemark2)
        Me.Controls.Add(Me.CompanyBox1)
        Me.Controls.Add(Me.LblRemark)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.LangGroupBox)
        Me.Controls.Add(Me.DeviceGroupBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Source Code Template"
        Me.DeviceGroupBox.ResumeLayout(False)
        Me.DeviceGroupBox.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.LangGroupBox.ResumeLayout(False)
        Me.LangGroupBox.PerformLayout()
        Me.CompanyBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelDevice As System.Windows.Forms.Label
    Friend WithEvents SelectDeviceCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LabelPartNo As System.Windows.Forms.Label
    Friend WithEvents SelectPartNoCombo As System.Windows.Forms.ComboBox
    Friend WithEvents DeviceGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents LabelFamily As System.Windows.Forms.Label
    Friend WithEvents SelectFamilyCombo As System.Windows.Forms.ComboBox
    Friend WithEvents CRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ASMRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TemplateButton As System.Windows.Forms.Button
    Friend WithEvents SaveFolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ReadyStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OK_StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents NG_StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LangGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LblRemark As System.Windows.Forms.Label
    Friend WithEvents CompanyBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LblRemark2 As System.Windows.Forms.Label

End Class
