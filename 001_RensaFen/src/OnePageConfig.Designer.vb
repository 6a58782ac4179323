Partial Class OnePageConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OnePageConfig))
        Me.StatusBar = New System.Windows.Forms.StatusStrip
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabelProgress = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.SelectDeviceBox = New System.Windows.Forms.GroupBox
        Me.LabelPartNo = New System.Windows.Forms.Label
        Me.LabelDevice = New System.Windows.Forms.Label
        Me.LabelFamily = New System.Windows.Forms.Label
        Me.SelectDeviceCombo = New System.Windows.Forms.ComboBox
        Me.SelectPartNoCombo = New System.Windows.Forms.ComboBox
        Me.SelectFamilyCombo = New System.Windows.Forms.ComboBox
        Me.SLBoardOption = New System.Windows.Forms.GroupBox
        Me.ProgramICCheckBox = New System.Windows.Forms.CheckBox
        Me.BuzzerCheckBox = New System.Windows.Forms.CheckBox
        Me.NumSLPortLabel = New System.Windows.Forms.Label
        Me.NumSLPortCombo = New System.Windows.Forms.ComboBox
        Me.DataLockCheckBox = New System.Windows.Forms.CheckBox
        Me.MenuBar = New System.Windows.Forms.ToolStrip
        Me.OperatingModeButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.SoftwareDevelopmentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProductionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ProjectFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProductionFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadButton = New System.Windows.Forms.ToolStripDropDownButton
        Me.LoadMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolSButton = New System.Windows.Forms.ToolStripDropDownButton
        Me.DownloadRecord = New System.Windows.Forms.ToolStripMenuItem
        Me.UserManualA = New System.Windows.Forms.ToolStripMenuItem
        Me.SupplementA = New System.Windows.Forms.ToolStripMenuItem
        Me.FirmwareFileInformationTS = New System.Windows.Forms.ToolStripMenuItem
        Me.ExtractFirmwareFileTS = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ISPBoardBox = New System.Windows.Forms.GroupBox
        Me.SelectSLBoardCombo = New System.Windows.Forms.ComboBox
        Me.FileBox = New System.Windows.Forms.GroupBox
        Me.CustInfoPanel = New System.Windows.Forms.Panel
        Me.CustFileLabel = New System.Windows.Forms.Label
        Me.SelectCustInfoCombo = New System.Windows.Forms.ComboBox
        Me.CustBrowseButton = New System.Windows.Forms.Button
        Me.DataFilePanel = New System.Windows.Forms.Panel
        Me.DataFillRstRadio = New System.Windows.Forms.RadioButton
        Me.DataFillLabel = New System.Windows.Forms.Label
        Me.DataBrowseButton = New System.Windows.Forms.Button
        Me.SelectDataFileCombo = New System.Windows.Forms.ComboBox
        Me.DataFileLabel = New System.Windows.Forms.Label
        Me.DataFill00Radio = New System.Windows.Forms.RadioButton
        Me.DataFillFFRadio = New System.Windows.Forms.RadioButton
        Me.ProgFilePanel = New System.Windows.Forms.Panel
        Me.ProgFillRstRadio = New System.Windows.Forms.RadioButton
        Me.ProgLockCheckBox = New System.Windows.Forms.CheckBox
        Me.ProgFill00Radio = New System.Windows.Forms.RadioButton
        Me.ProgFillFFRadio = New System.Windows.Forms.RadioButton
        Me.ProgFillLabel = New System.Windows.Forms.Label
        Me.ProgBrowseButton = New System.Windows.Forms.Button
        Me.ProgFileLabel = New System.Windows.Forms.Label
        Me.SelectProgFileCombo = New System.Windows.Forms.ComboBox
        Me.SelectProgSizeCombo = New System.Windows.Forms.ComboBox
        Me.ProgSizeLabel = New System.Windows.Forms.Label
        Me.ConfigButton = New System.Windows.Forms.Button
        Me.FirmwareInfoBox = New System.Windows.Forms.GroupBox
        Me.FWTitleLabel = New System.Windows.Forms.Label
        Me.ChecksumLabel = New System.Windows.Forms.Label
        Me.SelectFreqBox = New System.Windows.Forms.GroupBox
        Me.SelectFreqTextBox = New System.Windows.Forms.TextBox
        Me.SelectFreqCombo = New System.Windows.Forms.ComboBox
        Me.UnitLabel = New System.Windows.Forms.Label
        Me.AutoRichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.GenTmpCheckBox = New System.Windows.Forms.CheckBox
        Me.Text4 = New System.Windows.Forms.TextBox
        Me.Text3 = New System.Windows.Forms.TextBox
        Me.Text2 = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Config2_Button = New System.Windows.Forms.Button
        Me.UFFFFFFFF_CheckBox = New System.Windows.Forms.CheckBox
        Me.OwTmpCheckBox = New System.Windows.Forms.CheckBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SLP_USB_PI = New System.Windows.Forms.Button
        Me.SLP_USB_FT = New System.Windows.Forms.Button
        Me.VoltageLabel = New System.Windows.Forms.Label
        Me.VoltageTextBox = New System.Windows.Forms.TextBox
        Me.QtyText = New System.Windows.Forms.TextBox
        Me.QtyCheck = New System.Windows.Forms.CheckBox
        Me.MaskText = New System.Windows.Forms.TextBox
        Me.IDCheck = New System.Windows.Forms.CheckBox
        Me.OutFileButton = New System.Windows.Forms.Button
        Me.VerifyButton = New System.Windows.Forms.Button
        Me.ProductInfoButton = New System.Windows.Forms.Button
        Me.CustomerInfoButton = New System.Windows.Forms.Button
        Me.EraseButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.DebugButton = New System.Windows.Forms.Button
        Me.VerifyProgImage = New System.Windows.Forms.Button
        Me.ReadButton = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Text5 = New System.Windows.Forms.TextBox
        Me.TrimOWCheck = New System.Windows.Forms.CheckBox
        Me.SaveFolderDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.MessagePanel = New System.Windows.Forms.Panel
        Me.OnSiteTrimRadio = New System.Windows.Forms.RadioButton
        Me.FactTrimRadio = New System.Windows.Forms.RadioButton
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.StatusBar.SuspendLayout()
        Me.SelectDeviceBox.SuspendLayout()
        Me.SLBoardOption.SuspendLayout()
        Me.MenuBar.SuspendLayout()
        Me.ISPBoardBox.SuspendLayout()
        Me.FileBox.SuspendLayout()
        Me.CustInfoPanel.SuspendLayout()
        Me.DataFilePanel.SuspendLayout()
        Me.ProgFilePanel.SuspendLayout()
        Me.FirmwareInfoBox.SuspendLayout()
        Me.SelectFreqBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MessagePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgressBar, Me.StatusLabel})
        Me.StatusBar.Location = New System.Drawing.Point(0, 368)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Padding = New System.Windows.Forms.Padding(2, 0, 14, 0)
        Me.StatusBar.Size = New System.Drawing.Size(633, 28)
        Me.StatusBar.SizingGrip = False
        Me.StatusBar.TabIndex = 0
        Me.StatusBar.Text = "Status"
        '
        'ProgressBar
        '
        Me.ProgressBar.Maximum = 15000
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(150, 22)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusLabel.Size = New System.Drawing.Size(44, 23)
        Me.StatusLabel.Text = "Ready"
        '
        'ToolStripStatusLabelProgress
        '
        Me.ToolStripStatusLabelProgress.Name = "ToolStripStatusLabelProgress"
        Me.ToolStripStatusLabelProgress.Size = New System.Drawing.Size(47, 17)
        Me.ToolStripStatusLabelProgress.Text = "[blank]"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'SelectDeviceBox
        '
        Me.SelectDeviceBox.Controls.Add(Me.LabelPartNo)
        Me.SelectDeviceBox.Controls.Add(Me.LabelDevice)
        Me.SelectDeviceBox.Controls.Add(Me.LabelFamily)
        Me.SelectDeviceBox.Controls.Add(Me.SelectDeviceCombo)
        Me.SelectDeviceBox.Controls.Add(Me.SelectPartNoCombo)
        Me.SelectDeviceBox.Controls.Add(Me.SelectFamilyCombo)
        Me.SelectDeviceBox.Location = New System.Drawing.Point(12, 28)
        Me.SelectDeviceBox.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectDeviceBox.Name = "SelectDeviceBox"
        Me.SelectDeviceBox.Padding = New System.Windows.Forms.Padding(2)
        Me.SelectDeviceBox.Size = New System.Drawing.Size(610, 50)
        Me.SelectDeviceBox.TabIndex = 1
        Me.SelectDeviceBox.TabStop = False
        Me.SelectDeviceBox.Text = "Device"
        '
        'LabelPartNo
        '
        Me.LabelPartNo.AutoSize = True
        Me.LabelPartNo.Location = New System.Drawing.Point(389, 24)
        Me.LabelPartNo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelPartNo.Name = "LabelPartNo"
        Me.LabelPartNo.Size = New System.Drawing.Size(43, 12)
        Me.LabelPartNo.TabIndex = 4
        Me.LabelPartNo.Text = "Part No."
        '
        'LabelDevice
        '
        Me.LabelDevice.AutoSize = True
        Me.LabelDevice.Location = New System.Drawing.Point(187, 25)
        Me.LabelDevice.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelDevice.Name = "LabelDevice"
        Me.LabelDevice.Size = New System.Drawing.Size(41, 12)
        Me.LabelDevice.TabIndex = 2
        Me.LabelDevice.Text = "Product"
        '
        'LabelFamily
        '
        Me.LabelFamily.AutoSize = True
        Me.LabelFamily.Location = New System.Drawing.Point(6, 24)
        Me.LabelFamily.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelFamily.Name = "LabelFamily"
        Me.LabelFamily.Size = New System.Drawing.Size(37, 12)
        Me.LabelFamily.TabIndex = 0
        Me.LabelFamily.Text = "Family"
        '
        'SelectDeviceCombo
        '
        Me.SelectDeviceCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectDeviceCombo.FormattingEnabled = True
        Me.SelectDeviceCombo.Location = New System.Drawing.Point(238, 22)
        Me.SelectDeviceCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectDeviceCombo.Name = "SelectDeviceCombo"
        Me.SelectDeviceCombo.Size = New System.Drawing.Size(122, 20)
        Me.SelectDeviceCombo.TabIndex = 2
        '
        'SelectPartNoCombo
        '
        Me.SelectPartNoCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectPartNoCombo.FormattingEnabled = True
        Me.SelectPartNoCombo.Location = New System.Drawing.Point(436, 22)
        Me.SelectPartNoCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectPartNoCombo.Name = "SelectPartNoCombo"
        Me.SelectPartNoCombo.Size = New System.Drawing.Size(163, 20)
        Me.SelectPartNoCombo.TabIndex = 3
        '
        'SelectFamilyCombo
        '
        Me.SelectFamilyCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectFamilyCombo.FormattingEnabled = True
        Me.SelectFamilyCombo.Location = New System.Drawing.Point(50, 22)
        Me.SelectFamilyCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFamilyCombo.Name = "SelectFamilyCombo"
        Me.SelectFamilyCombo.Size = New System.Drawing.Size(114, 20)
        Me.SelectFamilyCombo.TabIndex = 1
        '
        'SLBoardOption
        '
        Me.SLBoardOption.Controls.Add(Me.ProgramICCheckBox)
        Me.SLBoardOption.Controls.Add(Me.BuzzerCheckBox)
        Me.SLBoardOption.Controls.Add(Me.NumSLPortLabel)
        Me.SLBoardOption.Controls.Add(Me.NumSLPortCombo)
        Me.SLBoardOption.Location = New System.Drawing.Point(460, 84)
        Me.SLBoardOption.Margin = New System.Windows.Forms.Padding(2)
        Me.SLBoardOption.Name = "SLBoardOption"
        Me.SLBoardOption.Padding = New System.Windows.Forms.Padding(2)
        Me.SLBoardOption.Size = New System.Drawing.Size(160, 92)
        Me.SLBoardOption.TabIndex = 5
        Me.SLBoardOption.TabStop = False
        Me.SLBoardOption.Text = "Option"
        Me.SLBoardOption.UseCompatibleTextRendering = True
        '
        'ProgramICCheckBox
        '
        Me.ProgramICCheckBox.AutoSize = True
        Me.ProgramICCheckBox.Location = New System.Drawing.Point(52, 70)
        Me.ProgramICCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgramICCheckBox.Name = "ProgramICCheckBox"
        Me.ProgramICCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProgramICCheckBox.Size = New System.Drawing.Size(99, 16)
        Me.ProgramICCheckBox.TabIndex = 3
        Me.ProgramICCheckBox.Text = "Download to IC"
        Me.ToolTip1.SetToolTip(Me.ProgramICCheckBox, "If enabled, when 'Download to SLP' button is pressed," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the SL Board program the IC automati" & _
                "cally " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "after download to SLP.")
        Me.ProgramICCheckBox.UseVisualStyleBackColor = True
        '
        'BuzzerCheckBox
        '
        Me.BuzzerCheckBox.AutoSize = True
        Me.BuzzerCheckBox.Location = New System.Drawing.Point(94, 46)
        Me.BuzzerCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.BuzzerCheckBox.Name = "BuzzerCheckBox"
        Me.BuzzerCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BuzzerCheckBox.Size = New System.Drawing.Size(57, 16)
        Me.BuzzerCheckBox.TabIndex = 2
        Me.BuzzerCheckBox.Text = "Buzzer"
        Me.ToolTip1.SetToolTip(Me.BuzzerCheckBox, "if enabled, the SL board beeps everytime program IC fail." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "no beep if program IC success.")
        Me.BuzzerCheckBox.UseVisualStyleBackColor = True
        '
        'NumSLPortLabel
        '
        Me.NumSLPortLabel.AutoSize = True
        Me.NumSLPortLabel.Location = New System.Drawing.Point(12, 26)
        Me.NumSLPortLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.NumSLPortLabel.Name = "NumSLPortLabel"
        Me.NumSLPortLabel.Size = New System.Drawing.Size(96, 12)
        Me.NumSLPortLabel.TabIndex = 0
        Me.NumSLPortLabel.Text = "No. of Ports Enable"
        Me.ToolTip1.SetToolTip(Me.NumSLPortLabel, "Number of ports on the SLP board to enable" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for programming")
        '
        'NumSLPortCombo
        '
        Me.NumSLPortCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NumSLPortCombo.FormattingEnabled = True
        Me.NumSLPortCombo.Location = New System.Drawing.Point(110, 22)
        Me.NumSLPortCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.NumSLPortCombo.Name = "NumSLPortCombo"
        Me.NumSLPortCombo.Size = New System.Drawing.Size(40, 20)
        Me.NumSLPortCombo.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.NumSLPortCombo, "Number of ports on the SLP board to enable" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for programming")
        '
        'DataLockCheckBox
        '
        Me.DataLockCheckBox.AutoSize = True
        Me.DataLockCheckBox.Location = New System.Drawing.Point(340, 25)
        Me.DataLockCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.DataLockCheckBox.Name = "DataLockCheckBox"
        Me.DataLockCheckBox.Size = New System.Drawing.Size(75, 16)
        Me.DataLockCheckBox.TabIndex = 11
        Me.DataLockCheckBox.Text = "Read Lock"
        Me.ToolTip1.SetToolTip(Me.DataLockCheckBox, "Lock content prevent from readback")
        Me.DataLockCheckBox.UseVisualStyleBackColor = True
        '
        'MenuBar
        '
        Me.MenuBar.BackColor = System.Drawing.Color.White
        Me.MenuBar.BackgroundImage = CType(resources.GetObject("MenuBar.BackgroundImage"), System.Drawing.Image)
        Me.MenuBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OperatingModeButton1, Me.SaveButton2, Me.LoadButton, Me.ToolSButton, Me.AboutButton})
        Me.MenuBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.MenuBar.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.MenuBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MenuBar.Size = New System.Drawing.Size(633, 23)
        Me.MenuBar.TabIndex = 0
        Me.MenuBar.Text = "Menu Bar"
        '
        'OperatingModeButton1
        '
        Me.OperatingModeButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SoftwareDevelopmentToolStripMenuItem, Me.ProductionToolStripMenuItem})
        Me.OperatingModeButton1.Image = CType(resources.GetObject("OperatingModeButton1.Image"), System.Drawing.Image)
        Me.OperatingModeButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OperatingModeButton1.Name = "OperatingModeButton1"
        Me.OperatingModeButton1.Size = New System.Drawing.Size(133, 20)
        Me.OperatingModeButton1.Text = "Operating Mode"
        '
        'SoftwareDevelopmentToolStripMenuItem
        '
        Me.SoftwareDevelopmentToolStripMenuItem.Name = "SoftwareDevelopmentToolStripMenuItem"
        Me.SoftwareDevelopmentToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.SoftwareDevelopmentToolStripMenuItem.Text = "Software Development"
        Me.SoftwareDevelopmentToolStripMenuItem.ToolTipText = "This mode for software development team" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Full control access."
        '
        'ProductionToolStripMenuItem
        '
        Me.ProductionToolStripMenuItem.Name = "ProductionToolStripMenuItem"
        Me.ProductionToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ProductionToolStripMenuItem.Text = "Production"
        Me.ProductionToolStripMenuItem.ToolTipText = "This mode for production team" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Limited access for security. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only production file" & _
            "(dcmp) can import."
        '
        'SaveButton2
        '
        Me.SaveButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProjectFileToolStripMenuItem, Me.ProductionFileToolStripMenuItem})
        Me.SaveButton2.Image = CType(resources.GetObject("SaveButton2.Image"), System.Drawing.Image)
        Me.SaveButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveButton2.Name = "SaveButton2"
        Me.SaveButton2.Size = New System.Drawing.Size(74, 20)
        Me.SaveButton2.Text = "Export"
        '
        'ProjectFileToolStripMenuItem
        '
        Me.ProjectFileToolStripMenuItem.Name = "ProjectFileToolStripMenuItem"
        Me.ProjectFileToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ProjectFileToolStripMenuItem.Text = "Project File"
        Me.ProjectFileToolStripMenuItem.ToolTipText = "Generate project file(dcx) for software development team"
        '
        'ProductionFileToolStripMenuItem
        '
        Me.ProductionFileToolStripMenuItem.Name = "ProductionFileToolStripMenuItem"
        Me.ProductionFileToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ProductionFileToolStripMenuItem.Text = "Production File"
        Me.ProductionFileToolStripMenuItem.ToolTipText = "Generate production file(dcmp) for production team"
        '
        'LoadButton
        '
        Me.LoadButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadMenuItem, Me.ToolStripSeparator1})
        Me.LoadButton.Image = CType(resources.GetObject("LoadButton.Image"), System.Drawing.Image)
        Me.LoadButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(75, 20)
        Me.LoadButton.Text = "&Import"
        Me.LoadButton.ToolTipText = "Load:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1) project file(dcx) for software development team" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2) production file(dcmp) for" & _
            " production team"
        '
        'LoadMenuItem
        '
        Me.LoadMenuItem.Name = "LoadMenuItem"
        Me.LoadMenuItem.Size = New System.Drawing.Size(125, 22)
        Me.LoadMenuItem.Text = "Browse..."
        Me.LoadMenuItem.ToolTipText = "Browse file"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(122, 6)
        '
        'ToolSButton
        '
        Me.ToolSButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DownloadRecord, Me.UserManualA, Me.SupplementA, Me.FirmwareFileInformationTS, Me.ExtractFirmwareFileTS})
        Me.ToolSButton.Image = CType(resources.GetObject("ToolSButton.Image"), System.Drawing.Image)
        Me.ToolSButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolSButton.Name = "ToolSButton"
        Me.ToolSButton.Size = New System.Drawing.Size(64, 20)
        Me.ToolSButton.Text = "&Help"
        Me.ToolSButton.ToolTipText = "help"
        '
        'DownloadRecord
        '
        Me.DownloadRecord.Name = "DownloadRecord"
        Me.DownloadRecord.Size = New System.Drawing.Size(218, 22)
        Me.DownloadRecord.Text = "Download History"
        Me.DownloadRecord.ToolTipText = "Every time download to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "SLP programmer will have " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "a record here."
        '
        'UserManualA
        '
        Me.UserManualA.Name = "UserManualA"
        Me.UserManualA.Size = New System.Drawing.Size(218, 22)
        Me.UserManualA.Text = "User Manual"
        '
        'SupplementA
        '
        Me.SupplementA.Name = "SupplementA"
        Me.SupplementA.Size = New System.Drawing.Size(218, 22)
        Me.SupplementA.Text = "Supplementary"
        '
        'FirmwareFileInformationTS
        '
        Me.FirmwareFileInformationTS.Name = "FirmwareFileInformationTS"
        Me.FirmwareFileInformationTS.Size = New System.Drawing.Size(218, 22)
        Me.FirmwareFileInformationTS.Text = "Firmware File Information"
        '
        'ExtractFirmwareFileTS
        '
        Me.ExtractFirmwareFileTS.Name = "ExtractFirmwareFileTS"
        Me.ExtractFirmwareFileTS.Size = New System.Drawing.Size(218, 22)
        Me.ExtractFirmwareFileTS.Text = "Extract Firmware File"
        Me.ExtractFirmwareFileTS.Visible = False
        '
        'AboutButton
        '
        Me.AboutButton.Image = CType(resources.GetObject("AboutButton.Image"), System.Drawing.Image)
        Me.AboutButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AboutButton.Name = "AboutButton"
        Me.AboutButton.Size = New System.Drawing.Size(63, 20)
        Me.AboutButton.Text = "&About"
        Me.AboutButton.ToolTipText = "About Company Information"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton2.Text = "ToolStripButtonSave"
        '
        'ISPBoardBox
        '
        Me.ISPBoardBox.Controls.Add(Me.SelectSLBoardCombo)
        Me.ISPBoardBox.Location = New System.Drawing.Point(12, 84)
        Me.ISPBoardBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ISPBoardBox.Name = "ISPBoardBox"
        Me.ISPBoardBox.Padding = New System.Windows.Forms.Padding(2)
        Me.ISPBoardBox.Size = New System.Drawing.Size(250, 50)
        Me.ISPBoardBox.TabIndex = 2
        Me.ISPBoardBox.TabStop = False
        Me.ISPBoardBox.Text = "SLP Board"
        '
        'SelectSLBoardCombo
        '
        Me.SelectSLBoardCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectSLBoardCombo.FormattingEnabled = True
        Me.SelectSLBoardCombo.Location = New System.Drawing.Point(10, 22)
        Me.SelectSLBoardCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectSLBoardCombo.Name = "SelectSLBoardCombo"
        Me.SelectSLBoardCombo.Size = New System.Drawing.Size(224, 20)
        Me.SelectSLBoardCombo.TabIndex = 1
        '
        'FileBox
        '
        Me.FileBox.Controls.Add(Me.CustInfoPanel)
        Me.FileBox.Controls.Add(Me.DataFilePanel)
        Me.FileBox.Controls.Add(Me.ProgFilePanel)
        Me.FileBox.Controls.Add(Me.SelectProgSizeCombo)
        Me.FileBox.Controls.Add(Me.ProgSizeLabel)
        Me.FileBox.Location = New System.Drawing.Point(12, 140)
        Me.FileBox.Margin = New System.Windows.Forms.Padding(2)
        Me.FileBox.Name = "FileBox"
        Me.FileBox.Padding = New System.Windows.Forms.Padding(2)
        Me.FileBox.Size = New System.Drawing.Size(442, 166)
        Me.FileBox.TabIndex = 4
        Me.FileBox.TabStop = False
        Me.FileBox.Text = "Firmware"
        '
        'CustInfoPanel
        '
        Me.CustInfoPanel.Controls.Add(Me.CustFileLabel)
        Me.CustInfoPanel.Controls.Add(Me.SelectCustInfoCombo)
        Me.CustInfoPanel.Controls.Add(Me.CustBrowseButton)
        Me.CustInfoPanel.Location = New System.Drawing.Point(6, 130)
        Me.CustInfoPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.CustInfoPanel.Name = "CustInfoPanel"
        Me.CustInfoPanel.Size = New System.Drawing.Size(430, 26)
        Me.CustInfoPanel.TabIndex = 21
        '
        'CustFileLabel
        '
        Me.CustFileLabel.AutoSize = True
        Me.CustFileLabel.Location = New System.Drawing.Point(2, 6)
        Me.CustFileLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CustFileLabel.Name = "CustFileLabel"
        Me.CustFileLabel.Size = New System.Drawing.Size(64, 12)
        Me.CustFileLabel.TabIndex = 16
        Me.CustFileLabel.Text = "Custom Info"
        Me.ToolTip1.SetToolTip(Me.CustFileLabel, "Input Customer information file, including 6 bytes." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "format: Model / Version / dummy" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Each item occupy " & _
                "2 bytes.")
        '
        'SelectCustInfoCombo
        '
        Me.SelectCustInfoCombo.FormattingEnabled = True
        Me.SelectCustInfoCombo.Location = New System.Drawing.Point(70, 2)
        Me.SelectCustInfoCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectCustInfoCombo.Name = "SelectCustInfoCombo"
        Me.SelectCustInfoCombo.Size = New System.Drawing.Size(300, 20)
        Me.SelectCustInfoCombo.TabIndex = 12
        '
        'CustBrowseButton
        '
        Me.CustBrowseButton.Location = New System.Drawing.Point(376, 1)
        Me.CustBrowseButton.Margin = New System.Windows.Forms.Padding(2)
        Me.CustBrowseButton.Name = "CustBrowseButton"
        Me.CustBrowseButton.Size = New System.Drawing.Size(50, 22)
        Me.CustBrowseButton.TabIndex = 13
        Me.CustBrowseButton.Text = "Browse"
        Me.CustBrowseButton.UseVisualStyleBackColor = True
        '
        'DataFilePanel
        '
        Me.DataFilePanel.Controls.Add(Me.DataFillRstRadio)
        Me.DataFilePanel.Controls.Add(Me.DataFillLabel)
        Me.DataFilePanel.Controls.Add(Me.DataBrowseButton)
        Me.DataFilePanel.Controls.Add(Me.SelectDataFileCombo)
        Me.DataFilePanel.Controls.Add(Me.DataFileLabel)
        Me.DataFilePanel.Controls.Add(Me.DataLockCheckBox)
        Me.DataFilePanel.Controls.Add(Me.DataFill00Radio)
        Me.DataFilePanel.Controls.Add(Me.DataFillFFRadio)
        Me.DataFilePanel.Location = New System.Drawing.Point(6, 86)
        Me.DataFilePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.DataFilePanel.Name = "DataFilePanel"
        Me.DataFilePanel.Size = New System.Drawing.Size(430, 42)
        Me.DataFilePanel.TabIndex = 20
        '
        'DataFillRstRadio
        '
        Me.DataFillRstRadio.AutoSize = True
        Me.DataFillRstRadio.Location = New System.Drawing.Point(273, 24)
        Me.DataFillRstRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.DataFillRstRadio.Name = "DataFillRstRadio"
        Me.DataFillRstRadio.Size = New System.Drawing.Size(55, 16)
        Me.DataFillRstRadio.TabIndex = 8
        Me.DataFillRstRadio.Text = "Restart"
        Me.ToolTip1.SetToolTip(Me.DataFillRstRadio, "Fill unused byte with pattern [0x02 0x00 0x00]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "which is the instruction ""JMP 0x0000""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to restart the program")
        Me.DataFillRstRadio.UseVisualStyleBackColor = True
        Me.DataFillRstRadio.Visible = False
        '
        'DataFillLabel
        '
        Me.DataFillLabel.AutoSize = True
        Me.DataFillLabel.Location = New System.Drawing.Point(68, 26)
        Me.DataFillLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DataFillLabel.Name = "DataFillLabel"
        Me.DataFillLabel.Size = New System.Drawing.Size(86, 12)
        Me.DataFillLabel.TabIndex = 12
        Me.DataFillLabel.Text = "Fill Unused Byte:"
        Me.ToolTip1.SetToolTip(Me.DataFillLabel, "If hex file, specify unused location content with" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "either 0x00 or 0xFF or Restart OpCode")
        '
        'DataBrowseButton
        '
        Me.DataBrowseButton.Location = New System.Drawing.Point(376, 1)
        Me.DataBrowseButton.Margin = New System.Windows.Forms.Padding(2)
        Me.DataBrowseButton.Name = "DataBrowseButton"
        Me.DataBrowseButton.Size = New System.Drawing.Size(50, 22)
        Me.DataBrowseButton.TabIndex = 8
        Me.DataBrowseButton.Text = "Browse"
        Me.DataBrowseButton.UseVisualStyleBackColor = True
        '
        'SelectDataFileCombo
        '
        Me.SelectDataFileCombo.FormattingEnabled = True
        Me.SelectDataFileCombo.Location = New System.Drawing.Point(70, 2)
        Me.SelectDataFileCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectDataFileCombo.Name = "SelectDataFileCombo"
        Me.SelectDataFileCombo.Size = New System.Drawing.Size(300, 20)
        Me.SelectDataFileCombo.TabIndex = 7
        '
        'DataFileLabel
        '
        Me.DataFileLabel.AutoSize = True
        Me.DataFileLabel.Location = New System.Drawing.Point(20, 6)
        Me.DataFileLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DataFileLabel.Name = "DataFileLabel"
        Me.DataFileLabel.Size = New System.Drawing.Size(46, 12)
        Me.DataFileLabel.TabIndex = 9
        Me.DataFileLabel.Text = "Data File"
        '
        'DataFill00Radio
        '
        Me.DataFill00Radio.AutoSize = True
        Me.DataFill00Radio.Location = New System.Drawing.Point(169, 24)
        Me.DataFill00Radio.Margin = New System.Windows.Forms.Padding(2)
        Me.DataFill00Radio.Name = "DataFill00Radio"
        Me.DataFill00Radio.Size = New System.Drawing.Size(47, 16)
        Me.DataFill00Radio.TabIndex = 9
        Me.DataFill00Radio.Text = "0x00"
        Me.ToolTip1.SetToolTip(Me.DataFill00Radio, "Fill unused byte with 0x00")
        Me.DataFill00Radio.UseVisualStyleBackColor = True
        '
        'DataFillFFRadio
        '
        Me.DataFillFFRadio.AutoSize = True
        Me.DataFillFFRadio.Location = New System.Drawing.Point(222, 24)
        Me.DataFillFFRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.DataFillFFRadio.Name = "DataFillFFRadio"
        Me.DataFillFFRadio.Size = New System.Drawing.Size(47, 16)
        Me.DataFillFFRadio.TabIndex = 10
        Me.DataFillFFRadio.Text = "0xFF"
        Me.ToolTip1.SetToolTip(Me.DataFillFFRadio, "Fill unused byte with 0xFF")
        Me.DataFillFFRadio.UseVisualStyleBackColor = True
        '
        'ProgFilePanel
        '
        Me.ProgFilePanel.Controls.Add(Me.ProgFillRstRadio)
        Me.ProgFilePanel.Controls.Add(Me.ProgLockCheckBox)
        Me.ProgFilePanel.Controls.Add(Me.ProgFill00Radio)
        Me.ProgFilePanel.Controls.Add(Me.ProgFillFFRadio)
        Me.ProgFilePanel.Controls.Add(Me.ProgFillLabel)
        Me.ProgFilePanel.Controls.Add(Me.ProgBrowseButton)
        Me.ProgFilePanel.Controls.Add(Me.ProgFileLabel)
        Me.ProgFilePanel.Controls.Add(Me.SelectProgFileCombo)
        Me.ProgFilePanel.Location = New System.Drawing.Point(6, 42)
        Me.ProgFilePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgFilePanel.Name = "ProgFilePanel"
        Me.ProgFilePanel.Size = New System.Drawing.Size(430, 44)
        Me.ProgFilePanel.TabIndex = 19
        '
        'ProgFillRstRadio
        '
        Me.ProgFillRstRadio.AutoSize = True
        Me.ProgFillRstRadio.Location = New System.Drawing.Point(273, 26)
        Me.ProgFillRstRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgFillRstRadio.Name = "ProgFillRstRadio"
        Me.ProgFillRstRadio.Size = New System.Drawing.Size(55, 16)
        Me.ProgFillRstRadio.TabIndex = 7
        Me.ProgFillRstRadio.Text = "Restart"
        Me.ToolTip1.SetToolTip(Me.ProgFillRstRadio, "Fill unused byte with pattern [0x02 0x00 0x00]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "which is the instruction ""JMP 0x0000""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to restart the program")
        Me.ProgFillRstRadio.UseVisualStyleBackColor = True
        '
        'ProgLockCheckBox
        '
        Me.ProgLockCheckBox.AutoSize = True
        Me.ProgLockCheckBox.Location = New System.Drawing.Point(340, 27)
        Me.ProgLockCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgLockCheckBox.Name = "ProgLockCheckBox"
        Me.ProgLockCheckBox.Size = New System.Drawing.Size(75, 16)
        Me.ProgLockCheckBox.TabIndex = 6
        Me.ProgLockCheckBox.Text = "Read Lock"
        Me.ToolTip1.SetToolTip(Me.ProgLockCheckBox, "Lock content prevent from readback")
        Me.ProgLockCheckBox.UseVisualStyleBackColor = True
        '
        'ProgFill00Radio
        '
        Me.ProgFill00Radio.AutoSize = True
        Me.ProgFill00Radio.Location = New System.Drawing.Point(169, 26)
        Me.ProgFill00Radio.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgFill00Radio.Name = "ProgFill00Radio"
        Me.ProgFill00Radio.Size = New System.Drawing.Size(47, 16)
        Me.ProgFill00Radio.TabIndex = 4
        Me.ProgFill00Radio.Text = "0x00"
        Me.ToolTip1.SetToolTip(Me.ProgFill00Radio, "Fill unused byte with 0x00")
        Me.ProgFill00Radio.UseVisualStyleBackColor = True
        '
        'ProgFillFFRadio
        '
        Me.ProgFillFFRadio.AutoSize = True
        Me.ProgFillFFRadio.Location = New System.Drawing.Point(222, 26)
        Me.ProgFillFFRadio.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgFillFFRadio.Name = "ProgFillFFRadio"
        Me.ProgFillFFRadio.Size = New System.Drawing.Size(47, 16)
        Me.ProgFillFFRadio.TabIndex = 5
        Me.ProgFillFFRadio.Text = "0xFF"
        Me.ToolTip1.SetToolTip(Me.ProgFillFFRadio, "Fill unused byte with 0xFF")
        Me.ProgFillFFRadio.UseVisualStyleBackColor = True
        '
        'ProgFillLabel
        '
        Me.ProgFillLabel.AutoSize = True
        Me.ProgFillLabel.Location = New System.Drawing.Point(68, 28)
        Me.ProgFillLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ProgFillLabel.Name = "ProgFillLabel"
        Me.ProgFillLabel.Size = New System.Drawing.Size(86, 12)
        Me.ProgFillLabel.TabIndex = 5
        Me.ProgFillLabel.Text = "Fill Unused Byte:"
        Me.ToolTip1.SetToolTip(Me.ProgFillLabel, "If hex file, specify unused location content with" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "either 0x00 or 0xFF or Restart OpCode")
        '
        'ProgBrowseButton
        '
        Me.ProgBrowseButton.Location = New System.Drawing.Point(376, 2)
        Me.ProgBrowseButton.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgBrowseButton.Name = "ProgBrowseButton"
        Me.ProgBrowseButton.Size = New System.Drawing.Size(50, 22)
        Me.ProgBrowseButton.TabIndex = 3
        Me.ProgBrowseButton.Text = "Browse"
        Me.ProgBrowseButton.UseVisualStyleBackColor = True
        '
        'ProgFileLabel
        '
        Me.ProgFileLabel.AutoSize = True
        Me.ProgFileLabel.Location = New System.Drawing.Point(1, 7)
        Me.ProgFileLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ProgFileLabel.Name = "ProgFileLabel"
        Me.ProgFileLabel.Size = New System.Drawing.Size(65, 12)
        Me.ProgFileLabel.TabIndex = 2
        Me.ProgFileLabel.Text = "Program File"
        '
        'SelectProgFileCombo
        '
        Me.SelectProgFileCombo.FormattingEnabled = True
        Me.SelectProgFileCombo.Location = New System.Drawing.Point(70, 3)
        Me.SelectProgFileCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectProgFileCombo.Name = "SelectProgFileCombo"
        Me.SelectProgFileCombo.Size = New System.Drawing.Size(300, 20)
        Me.SelectProgFileCombo.TabIndex = 2
        '
        'SelectProgSizeCombo
        '
        Me.SelectProgSizeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectProgSizeCombo.FormattingEnabled = True
        Me.SelectProgSizeCombo.Location = New System.Drawing.Point(133, 18)
        Me.SelectProgSizeCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectProgSizeCombo.Name = "SelectProgSizeCombo"
        Me.SelectProgSizeCombo.Size = New System.Drawing.Size(100, 20)
        Me.SelectProgSizeCombo.TabIndex = 1
        '
        'ProgSizeLabel
        '
        Me.ProgSizeLabel.AutoSize = True
        Me.ProgSizeLabel.Location = New System.Drawing.Point(8, 21)
        Me.ProgSizeLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ProgSizeLabel.Name = "ProgSizeLabel"
        Me.ProgSizeLabel.Size = New System.Drawing.Size(121, 12)
        Me.ProgSizeLabel.TabIndex = 0
        Me.ProgSizeLabel.Text = "Program Flash Size (KB)"
        '
        'ConfigButton
        '
        Me.ConfigButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.ConfigButton.Location = New System.Drawing.Point(460, 258)
        Me.ConfigButton.Margin = New System.Windows.Forms.Padding(2)
        Me.ConfigButton.Name = "ConfigButton"
        Me.ConfigButton.Size = New System.Drawing.Size(160, 48)
        Me.ConfigButton.TabIndex = 8
        Me.ConfigButton.Text = "Download to SLP"
        Me.ToolTip1.SetToolTip(Me.ConfigButton, "Download the necessary configuration to the SL board")
        Me.ConfigButton.UseVisualStyleBackColor = True
        '
        'FirmwareInfoBox
        '
        Me.FirmwareInfoBox.Controls.Add(Me.FWTitleLabel)
        Me.FirmwareInfoBox.Controls.Add(Me.ChecksumLabel)
        Me.FirmwareInfoBox.Location = New System.Drawing.Point(460, 182)
        Me.FirmwareInfoBox.Margin = New System.Windows.Forms.Padding(2)
        Me.FirmwareInfoBox.Name = "FirmwareInfoBox"
        Me.FirmwareInfoBox.Padding = New System.Windows.Forms.Padding(2)
        Me.FirmwareInfoBox.Size = New System.Drawing.Size(160, 70)
        Me.FirmwareInfoBox.TabIndex = 6
        Me.FirmwareInfoBox.TabStop = False
        Me.FirmwareInfoBox.Text = "Firmware ID"
        Me.ToolTip1.SetToolTip(Me.FirmwareInfoBox, resources.GetString("FirmwareInfoBox.ToolTip"))
        '
        'FWTitleLabel
        '
        Me.FWTitleLabel.AutoSize = True
        Me.FWTitleLabel.Location = New System.Drawing.Point(30, 26)
        Me.FWTitleLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.FWTitleLabel.Name = "FWTitleLabel"
        Me.FWTitleLabel.Size = New System.Drawing.Size(93, 12)
        Me.FWTitleLabel.TabIndex = 1
        Me.FWTitleLabel.Text = "Model:  Ver.  :  CS"
        Me.ToolTip1.SetToolTip(Me.FWTitleLabel, resources.GetString("FWTitleLabel.ToolTip"))
        '
        'ChecksumLabel
        '
        Me.ChecksumLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChecksumLabel.AutoSize = True
        Me.ChecksumLabel.Location = New System.Drawing.Point(28, 46)
        Me.ChecksumLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ChecksumLabel.Name = "ChecksumLabel"
        Me.ChecksumLabel.Size = New System.Drawing.Size(107, 12)
        Me.ChecksumLabel.TabIndex = 0
        Me.ChecksumLabel.Text = "XXXX:XXXX:XXXX"
        Me.ChecksumLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SelectFreqBox
        '
        Me.SelectFreqBox.Controls.Add(Me.SelectFreqTextBox)
        Me.SelectFreqBox.Controls.Add(Me.SelectFreqCombo)
        Me.SelectFreqBox.Controls.Add(Me.UnitLabel)
        Me.SelectFreqBox.Location = New System.Drawing.Point(268, 84)
        Me.SelectFreqBox.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFreqBox.Name = "SelectFreqBox"
        Me.SelectFreqBox.Padding = New System.Windows.Forms.Padding(2)
        Me.SelectFreqBox.Size = New System.Drawing.Size(186, 50)
        Me.SelectFreqBox.TabIndex = 3
        Me.SelectFreqBox.TabStop = False
        Me.SelectFreqBox.Text = "Clock Frequency"
        '
        'SelectFreqTextBox
        '
        Me.SelectFreqTextBox.AcceptsReturn = True
        Me.SelectFreqTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.SelectFreqTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectFreqTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectFreqTextBox.Location = New System.Drawing.Point(6, 20)
        Me.SelectFreqTextBox.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFreqTextBox.MaxLength = 4
        Me.SelectFreqTextBox.Name = "SelectFreqTextBox"
        Me.SelectFreqTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectFreqTextBox.Size = New System.Drawing.Size(114, 22)
        Me.SelectFreqTextBox.TabIndex = 1
        Me.SelectFreqTextBox.Visible = False
        '
        'SelectFreqCombo
        '
        Me.SelectFreqCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectFreqCombo.FormattingEnabled = True
        Me.SelectFreqCombo.Location = New System.Drawing.Point(6, 22)
        Me.SelectFreqCombo.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectFreqCombo.Name = "SelectFreqCombo"
        Me.SelectFreqCombo.Size = New System.Drawing.Size(114, 20)
        Me.SelectFreqCombo.TabIndex = 2
        '
        'UnitLabel
        '
        Me.UnitLabel.AutoSize = True
        Me.UnitLabel.Location = New System.Drawing.Point(124, 26)
        Me.UnitLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.UnitLabel.Name = "UnitLabel"
        Me.UnitLabel.Size = New System.Drawing.Size(28, 12)
        Me.UnitLabel.TabIndex = 3
        Me.UnitLabel.Text = "MHz"
        Me.UnitLabel.Visible = False
        '
        'AutoRichTextBox1
        '
        Me.AutoRichTextBox1.Location = New System.Drawing.Point(12, 2)
        Me.AutoRichTextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.AutoRichTextBox1.Name = "AutoRichTextBox1"
        Me.AutoRichTextBox1.ReadOnly = True
        Me.AutoRichTextBox1.Size = New System.Drawing.Size(376, 54)
        Me.AutoRichTextBox1.TabIndex = 8
        Me.AutoRichTextBox1.Text = ""
        '
        'GenTmpCheckBox
        '
        Me.GenTmpCheckBox.AutoSize = True
        Me.GenTmpCheckBox.Location = New System.Drawing.Point(395, 2)
        Me.GenTmpCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.GenTmpCheckBox.Name = "GenTmpCheckBox"
        Me.GenTmpCheckBox.Size = New System.Drawing.Size(47, 16)
        Me.GenTmpCheckBox.TabIndex = 9
        Me.GenTmpCheckBox.Text = "GTO"
        Me.ToolTip1.SetToolTip(Me.GenTmpCheckBox, "Generate Tmp Only")
        Me.GenTmpCheckBox.UseVisualStyleBackColor = True
        Me.GenTmpCheckBox.Visible = False
        '
        'Text4
        '
        Me.Text4.AcceptsReturn = True
        Me.Text4.BackColor = System.Drawing.SystemColors.Window
        Me.Text4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text4.Enabled = False
        Me.Text4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text4.Location = New System.Drawing.Point(892, 113)
        Me.Text4.Margin = New System.Windows.Forms.Padding(2)
        Me.Text4.MaxLength = 4
        Me.Text4.Name = "Text4"
        Me.Text4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text4.Size = New System.Drawing.Size(42, 22)
        Me.Text4.TabIndex = 15
        Me.Text4.TabStop = False
        Me.Text4.Visible = False
        '
        'Text3
        '
        Me.Text3.AcceptsReturn = True
        Me.Text3.BackColor = System.Drawing.SystemColors.Window
        Me.Text3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text3.Enabled = False
        Me.Text3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text3.Location = New System.Drawing.Point(892, 81)
        Me.Text3.Margin = New System.Windows.Forms.Padding(2)
        Me.Text3.MaxLength = 4
        Me.Text3.Name = "Text3"
        Me.Text3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text3.Size = New System.Drawing.Size(42, 22)
        Me.Text3.TabIndex = 14
        Me.Text3.TabStop = False
        Me.Text3.Visible = False
        '
        'Text2
        '
        Me.Text2.AcceptsReturn = True
        Me.Text2.BackColor = System.Drawing.SystemColors.Window
        Me.Text2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text2.Enabled = False
        Me.Text2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text2.Location = New System.Drawing.Point(892, 49)
        Me.Text2.Margin = New System.Windows.Forms.Padding(2)
        Me.Text2.MaxLength = 4
        Me.Text2.Name = "Text2"
        Me.Text2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text2.Size = New System.Drawing.Size(42, 22)
        Me.Text2.TabIndex = 13
        Me.Text2.TabStop = False
        Me.Text2.Visible = False
        '
        'Config2_Button
        '
        Me.Config2_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Config2_Button.Location = New System.Drawing.Point(460, 258)
        Me.Config2_Button.Name = "Config2_Button"
        Me.Config2_Button.Size = New System.Drawing.Size(160, 48)
        Me.Config2_Button.TabIndex = 7
        Me.Config2_Button.Text = "OK"
        Me.ToolTip1.SetToolTip(Me.Config2_Button, "Press 'OK' to finish the settings.")
        Me.Config2_Button.UseVisualStyleBackColor = True
        '
        'UFFFFFFFF_CheckBox
        '
        Me.UFFFFFFFF_CheckBox.AutoSize = True
        Me.UFFFFFFFF_CheckBox.Location = New System.Drawing.Point(395, 30)
        Me.UFFFFFFFF_CheckBox.Name = "UFFFFFFFF_CheckBox"
        Me.UFFFFFFFF_CheckBox.Size = New System.Drawing.Size(62, 16)
        Me.UFFFFFFFF_CheckBox.TabIndex = 11
        Me.UFFFFFFFF_CheckBox.Text = "useXvcf"
        Me.ToolTip1.SetToolTip(Me.UFFFFFFFF_CheckBox, "use xilinx file (SL.xsvf) under " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "folder ""0xFFFFFFFF""")
        Me.UFFFFFFFF_CheckBox.UseVisualStyleBackColor = True
        Me.UFFFFFFFF_CheckBox.Visible = False
        '
        'OwTmpCheckBox
        '
        Me.OwTmpCheckBox.AutoSize = True
        Me.OwTmpCheckBox.Location = New System.Drawing.Point(395, 16)
        Me.OwTmpCheckBox.Name = "OwTmpCheckBox"
        Me.OwTmpCheckBox.Size = New System.Drawing.Size(50, 16)
        Me.OwTmpCheckBox.TabIndex = 10
        Me.OwTmpCheckBox.Text = "OWT"
        Me.ToolTip1.SetToolTip(Me.OwTmpCheckBox, "Overwrite Tmp(use write-user)")
        Me.OwTmpCheckBox.UseVisualStyleBackColor = True
        Me.OwTmpCheckBox.Visible = False
        '
        'SLP_USB_PI
        '
        Me.SLP_USB_PI.Location = New System.Drawing.Point(10, 250)
        Me.SLP_USB_PI.Margin = New System.Windows.Forms.Padding(2)
        Me.SLP_USB_PI.Name = "SLP_USB_PI"
        Me.SLP_USB_PI.Size = New System.Drawing.Size(138, 40)
        Me.SLP_USB_PI.TabIndex = 11
        Me.SLP_USB_PI.Text = "DC6688SLP-USB Production Initialization"
        Me.SLP_USB_PI.UseVisualStyleBackColor = True
        Me.SLP_USB_PI.Visible = False
        '
        'SLP_USB_FT
        '
        Me.SLP_USB_FT.Location = New System.Drawing.Point(10, 294)
        Me.SLP_USB_FT.Margin = New System.Windows.Forms.Padding(2)
        Me.SLP_USB_FT.Name = "SLP_USB_FT"
        Me.SLP_USB_FT.Size = New System.Drawing.Size(136, 38)
        Me.SLP_USB_FT.TabIndex = 12
        Me.SLP_USB_FT.Text = "DC6688SLP-USB Factory Testing"
        Me.SLP_USB_FT.UseVisualStyleBackColor = True
        Me.SLP_USB_FT.Visible = False
        '
        'VoltageLabel
        '
        Me.VoltageLabel.BackColor = System.Drawing.SystemColors.Control
        Me.VoltageLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.VoltageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VoltageLabel.Location = New System.Drawing.Point(8, 218)
        Me.VoltageLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.VoltageLabel.Name = "VoltageLabel"
        Me.VoltageLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.VoltageLabel.Size = New System.Drawing.Size(184, 22)
        Me.VoltageLabel.TabIndex = 20
        Me.VoltageLabel.Text = "Programming Voltage:                    V"
        Me.VoltageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.VoltageLabel.Visible = False
        '
        'VoltageTextBox
        '
        Me.VoltageTextBox.Location = New System.Drawing.Point(122, 219)
        Me.VoltageTextBox.Margin = New System.Windows.Forms.Padding(2)
        Me.VoltageTextBox.Name = "VoltageTextBox"
        Me.VoltageTextBox.Size = New System.Drawing.Size(48, 22)
        Me.VoltageTextBox.TabIndex = 10
        Me.VoltageTextBox.Text = "3.5"
        Me.VoltageTextBox.Visible = False
        '
        'QtyText
        '
        Me.QtyText.AcceptsReturn = True
        Me.QtyText.BackColor = System.Drawing.SystemColors.Window
        Me.QtyText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.QtyText.Enabled = False
        Me.QtyText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.QtyText.Location = New System.Drawing.Point(80, 170)
        Me.QtyText.Margin = New System.Windows.Forms.Padding(2)
        Me.QtyText.MaxLength = 0
        Me.QtyText.Name = "QtyText"
        Me.QtyText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QtyText.Size = New System.Drawing.Size(66, 22)
        Me.QtyText.TabIndex = 7
        Me.QtyText.Text = "1000000"
        Me.QtyText.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.QtyText.Visible = False
        '
        'QtyCheck
        '
        Me.QtyCheck.BackColor = System.Drawing.SystemColors.Control
        Me.QtyCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.QtyCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.QtyCheck.Location = New System.Drawing.Point(10, 170)
        Me.QtyCheck.Margin = New System.Windows.Forms.Padding(2)
        Me.QtyCheck.Name = "QtyCheck"
        Me.QtyCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QtyCheck.Size = New System.Drawing.Size(70, 22)
        Me.QtyCheck.TabIndex = 6
        Me.QtyCheck.Text = "Prog.Qty:"
        Me.QtyCheck.UseVisualStyleBackColor = False
        Me.QtyCheck.Visible = False
        '
        'MaskText
        '
        Me.MaskText.AcceptsReturn = True
        Me.MaskText.BackColor = System.Drawing.SystemColors.Window
        Me.MaskText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MaskText.Enabled = False
        Me.MaskText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.MaskText.Location = New System.Drawing.Point(176, 194)
        Me.MaskText.Margin = New System.Windows.Forms.Padding(2)
        Me.MaskText.MaxLength = 0
        Me.MaskText.Name = "MaskText"
        Me.MaskText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MaskText.Size = New System.Drawing.Size(66, 22)
        Me.MaskText.TabIndex = 9
        Me.MaskText.Text = "FFFFFFFF"
        Me.MaskText.Visible = False
        '
        'IDCheck
        '
        Me.IDCheck.BackColor = System.Drawing.SystemColors.Control
        Me.IDCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.IDCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IDCheck.Location = New System.Drawing.Point(10, 194)
        Me.IDCheck.Margin = New System.Windows.Forms.Padding(2)
        Me.IDCheck.Name = "IDCheck"
        Me.IDCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.IDCheck.Size = New System.Drawing.Size(170, 22)
        Me.IDCheck.TabIndex = 8
        Me.IDCheck.Text = "Check Customer ID -> Mask:"
        Me.IDCheck.UseVisualStyleBackColor = False
        Me.IDCheck.Visible = False
        '
        'OutFileButton
        '
        Me.OutFileButton.BackColor = System.Drawing.SystemColors.Control
        Me.OutFileButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OutFileButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OutFileButton.Location = New System.Drawing.Point(70, 22)
        Me.OutFileButton.Margin = New System.Windows.Forms.Padding(2)
        Me.OutFileButton.Name = "OutFileButton"
        Me.OutFileButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OutFileButton.Size = New System.Drawing.Size(56, 34)
        Me.OutFileButton.TabIndex = 2
        Me.OutFileButton.Text = "File"
        Me.OutFileButton.UseVisualStyleBackColor = False
        Me.OutFileButton.Visible = False
        '
        'VerifyButton
        '
        Me.VerifyButton.BackColor = System.Drawing.SystemColors.Control
        Me.VerifyButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.VerifyButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VerifyButton.Location = New System.Drawing.Point(8, 22)
        Me.VerifyButton.Margin = New System.Windows.Forms.Padding(2)
        Me.VerifyButton.Name = "VerifyButton"
        Me.VerifyButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.VerifyButton.Size = New System.Drawing.Size(56, 34)
        Me.VerifyButton.TabIndex = 1
        Me.VerifyButton.Text = "Verify"
        Me.VerifyButton.UseVisualStyleBackColor = False
        Me.VerifyButton.Visible = False
        '
        'ProductInfoButton
        '
        Me.ProductInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ProductInfoButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductInfoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.ProductInfoButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductInfoButton.Location = New System.Drawing.Point(8, 60)
        Me.ProductInfoButton.Margin = New System.Windows.Forms.Padding(2)
        Me.ProductInfoButton.Name = "ProductInfoButton"
        Me.ProductInfoButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ProductInfoButton.Size = New System.Drawing.Size(92, 34)
        Me.ProductInfoButton.TabIndex = 3
        Me.ProductInfoButton.Text = "Device Info"
        Me.ProductInfoButton.UseVisualStyleBackColor = False
        Me.ProductInfoButton.Visible = False
        '
        'CustomerInfoButton
        '
        Me.CustomerInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.CustomerInfoButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CustomerInfoButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.CustomerInfoButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CustomerInfoButton.Location = New System.Drawing.Point(8, 60)
        Me.CustomerInfoButton.Margin = New System.Windows.Forms.Padding(2)
        Me.CustomerInfoButton.Name = "CustomerInfoButton"
        Me.CustomerInfoButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CustomerInfoButton.Size = New System.Drawing.Size(92, 34)
        Me.CustomerInfoButton.TabIndex = 4
        Me.CustomerInfoButton.Text = "Custom Info"
        Me.CustomerInfoButton.UseVisualStyleBackColor = False
        Me.CustomerInfoButton.Visible = False
        '
        'EraseButton
        '
        Me.EraseButton.BackColor = System.Drawing.SystemColors.Control
        Me.EraseButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.EraseButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EraseButton.Location = New System.Drawing.Point(8, 98)
        Me.EraseButton.Margin = New System.Windows.Forms.Padding(2)
        Me.EraseButton.Name = "EraseButton"
        Me.EraseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EraseButton.Size = New System.Drawing.Size(56, 34)
        Me.EraseButton.TabIndex = 5
        Me.EraseButton.Text = "Erase"
        Me.EraseButton.UseVisualStyleBackColor = False
        Me.EraseButton.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DebugButton)
        Me.GroupBox1.Controls.Add(Me.VerifyProgImage)
        Me.GroupBox1.Controls.Add(Me.ReadButton)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Text5)
        Me.GroupBox1.Controls.Add(Me.QtyText)
        Me.GroupBox1.Controls.Add(Me.MaskText)
        Me.GroupBox1.Controls.Add(Me.ProductInfoButton)
        Me.GroupBox1.Controls.Add(Me.EraseButton)
        Me.GroupBox1.Controls.Add(Me.VoltageTextBox)
        Me.GroupBox1.Controls.Add(Me.CustomerInfoButton)
        Me.GroupBox1.Controls.Add(Me.SLP_USB_FT)
        Me.GroupBox1.Controls.Add(Me.SLP_USB_PI)
        Me.GroupBox1.Controls.Add(Me.VerifyButton)
        Me.GroupBox1.Controls.Add(Me.OutFileButton)
        Me.GroupBox1.Controls.Add(Me.VoltageLabel)
        Me.GroupBox1.Controls.Add(Me.IDCheck)
        Me.GroupBox1.Controls.Add(Me.QtyCheck)
        Me.GroupBox1.Location = New System.Drawing.Point(638, 28)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(250, 338)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Option 2"
        '
        'DebugButton
        '
        Me.DebugButton.Location = New System.Drawing.Point(8, 137)
        Me.DebugButton.Name = "DebugButton"
        Me.DebugButton.Size = New System.Drawing.Size(56, 31)
        Me.DebugButton.TabIndex = 48
        Me.DebugButton.Text = "Debug"
        Me.DebugButton.UseVisualStyleBackColor = True
        Me.DebugButton.Visible = False
        '
        'VerifyProgImage
        '
        Me.VerifyProgImage.BackColor = System.Drawing.SystemColors.Control
        Me.VerifyProgImage.Cursor = System.Windows.Forms.Cursors.Default
        Me.VerifyProgImage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VerifyProgImage.Location = New System.Drawing.Point(70, 98)
        Me.VerifyProgImage.Margin = New System.Windows.Forms.Padding(2)
        Me.VerifyProgImage.Name = "VerifyProgImage"
        Me.VerifyProgImage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.VerifyProgImage.Size = New System.Drawing.Size(56, 34)
        Me.VerifyProgImage.TabIndex = 47
        Me.VerifyProgImage.Text = "Verify Progr"
        Me.VerifyProgImage.UseVisualStyleBackColor = False
        '
        'ReadButton
        '
        Me.ReadButton.BackColor = System.Drawing.SystemColors.Control
        Me.ReadButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ReadButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ReadButton.Location = New System.Drawing.Point(164, 60)
        Me.ReadButton.Margin = New System.Windows.Forms.Padding(2)
        Me.ReadButton.Name = "ReadButton"
        Me.ReadButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReadButton.Size = New System.Drawing.Size(56, 34)
        Me.ReadButton.TabIndex = 24
        Me.ReadButton.Text = "Read"
        Me.ReadButton.UseVisualStyleBackColor = False
        Me.ReadButton.Visible = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button3.Location = New System.Drawing.Point(104, 60)
        Me.Button3.Margin = New System.Windows.Forms.Padding(2)
        Me.Button3.Name = "Button3"
        Me.Button3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button3.Size = New System.Drawing.Size(56, 34)
        Me.Button3.TabIndex = 23
        Me.Button3.Text = "Erase + Program"
        Me.Button3.UseVisualStyleBackColor = False
        Me.Button3.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(140, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 12)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Temp. Co."
        Me.Label1.Visible = False
        '
        'Text5
        '
        Me.Text5.AcceptsReturn = True
        Me.Text5.BackColor = System.Drawing.SystemColors.Window
        Me.Text5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text5.Location = New System.Drawing.Point(200, 22)
        Me.Text5.Margin = New System.Windows.Forms.Padding(2)
        Me.Text5.MaxLength = 4
        Me.Text5.Name = "Text5"
        Me.Text5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text5.Size = New System.Drawing.Size(42, 22)
        Me.Text5.TabIndex = 21
        Me.Text5.TabStop = False
        Me.Text5.Visible = False
        '
        'TrimOWCheck
        '
        Me.TrimOWCheck.Location = New System.Drawing.Point(395, 44)
        Me.TrimOWCheck.Name = "TrimOWCheck"
        Me.TrimOWCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TrimOWCheck.Size = New System.Drawing.Size(79, 16)
        Me.TrimOWCheck.TabIndex = 22
        Me.TrimOWCheck.Text = "Trim Write"
        Me.TrimOWCheck.UseVisualStyleBackColor = True
        Me.TrimOWCheck.Visible = False
        '
        'MessagePanel
        '
        Me.MessagePanel.Controls.Add(Me.OnSiteTrimRadio)
        Me.MessagePanel.Controls.Add(Me.FactTrimRadio)
        Me.MessagePanel.Controls.Add(Me.TrimOWCheck)
        Me.MessagePanel.Controls.Add(Me.UFFFFFFFF_CheckBox)
        Me.MessagePanel.Controls.Add(Me.OwTmpCheckBox)
        Me.MessagePanel.Controls.Add(Me.AutoRichTextBox1)
        Me.MessagePanel.Controls.Add(Me.GenTmpCheckBox)
        Me.MessagePanel.Location = New System.Drawing.Point(0, 308)
        Me.MessagePanel.Name = "MessagePanel"
        Me.MessagePanel.Size = New System.Drawing.Size(633, 58)
        Me.MessagePanel.TabIndex = 44
        '
        'OnSiteTrimRadio
        '
        Me.OnSiteTrimRadio.AutoSize = True
        Me.OnSiteTrimRadio.Location = New System.Drawing.Point(470, 16)
        Me.OnSiteTrimRadio.Name = "OnSiteTrimRadio"
        Me.OnSiteTrimRadio.Size = New System.Drawing.Size(135, 16)
        Me.OnSiteTrimRadio.TabIndex = 24
        Me.OnSiteTrimRadio.Text = "On-board Trim(On-site)"
        Me.OnSiteTrimRadio.UseVisualStyleBackColor = True
        Me.OnSiteTrimRadio.Visible = False
        '
        'FactTrimRadio
        '
        Me.FactTrimRadio.AutoSize = True
        Me.FactTrimRadio.Location = New System.Drawing.Point(470, 1)
        Me.FactTrimRadio.Name = "FactTrimRadio"
        Me.FactTrimRadio.Size = New System.Drawing.Size(161, 16)
        Me.FactTrimRadio.TabIndex = 23
        Me.FactTrimRadio.Text = "Keep IC Trim Value(Factory)"
        Me.FactTrimRadio.UseVisualStyleBackColor = True
        Me.FactTrimRadio.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(900, 151)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(62, 30)
        Me.Button1.TabIndex = 45
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(900, 201)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(61, 39)
        Me.Button2.TabIndex = 46
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'OnePageConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(633, 396)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Config2_Button)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SelectFreqBox)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.FirmwareInfoBox)
        Me.Controls.Add(Me.ConfigButton)
        Me.Controls.Add(Me.Text3)
        Me.Controls.Add(Me.FileBox)
        Me.Controls.Add(Me.ISPBoardBox)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.SLBoardOption)
        Me.Controls.Add(Me.Text4)
        Me.Controls.Add(Me.SelectDeviceBox)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.MessagePanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OnePageConfig"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "SLP.exe"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.SelectDeviceBox.ResumeLayout(False)
        Me.SelectDeviceBox.PerformLayout()
        Me.SLBoardOption.ResumeLayout(False)
        Me.SLBoardOption.PerformLayout()
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        Me.ISPBoardBox.ResumeLayout(False)
        Me.FileBox.ResumeLayout(False)
        Me.FileBox.PerformLayout()
        Me.CustInfoPanel.ResumeLayout(False)
        Me.CustInfoPanel.PerformLayout()
        Me.DataFilePanel.ResumeLayout(False)
        Me.DataFilePanel.PerformLayout()
        Me.ProgFilePanel.ResumeLayout(False)
        Me.ProgFilePanel.PerformLayout()
        Me.FirmwareInfoBox.ResumeLayout(False)
        Me.FirmwareInfoBox.PerformLayout()
        Me.SelectFreqBox.ResumeLayout(False)
        Me.SelectFreqBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MessagePanel.ResumeLayout(False)
        Me.MessagePanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
