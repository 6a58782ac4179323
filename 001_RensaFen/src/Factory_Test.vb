''' <summary>
''' DC6688SLP-USB factory testing. The setting file (FactoryTest.sFile, chosen with SettingButton
''' and kept for the session) lists the board descriptions and their serial numbers, in the form
''' LoadSetting and LoadSerialNumber read:
'''   Description:&lt;description&gt;
'''   Serial:
'''   &lt;serial number&gt; (one a line)
'''   (blank line)
'''   ... further blocks, each ending with one blank line ...
'''   END
''' LoadSetting stops only at END. Test opens the board with the chosen description and serial
''' and reads back the "/S" sub-ID kept in its USB EEPROM.
''' </summary>
Public Class Factory_Test
    Private lCurPos As Long

    Private Sub Factory_Test_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If FactoryTest.sFile <> "" Then LoadSetting(FactoryTest.sFile, DescriptionCombo)
    End Sub

    Private Sub SettingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingButton.Click
        OpenFileDialog1.Filter = "Text File (*.txt)|*.txt|All Files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        FactoryTest.sFile = OpenFileDialog1.FileName
        SerialCombo.Items.Clear()
        LoadSetting(FactoryTest.sFile, DescriptionCombo)
    End Sub

    Private Sub DescriptionCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescriptionCombo.SelectedIndexChanged
        LoadSerialNumber(FactoryTest.sFile, DescriptionCombo.Text, SerialCombo)
        If SerialCombo.Items.Count > 0 Then SerialCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Opens the board as GetUSBsubID does (mode 94, 128 spaces for the EEPROM text). A board
    ''' that does not open is reported through ShowErrA.
    ''' </summary>
    Private Sub TestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestButton.Click
        Dim Status As Integer
        Dim iResult As Integer = 0
        Dim sSubID As String = ""
        Dim sEEPROM As String = New String(" "c, 128)

        lCurPos = 0
        FtRichTextBox1.Clear()
        lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, "0) Open Board. . .", Color.Black)
        FtRichTextBox1.Refresh()
        Status = DLL.OpenDevice_EDP2(DescriptionCombo.Text, SerialCombo.Text, 94UI, sEEPROM)
        If Status <> 0 Then
            lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, "Failed !!" & vbCrLf, Color.Red)
            ShowErrA(Status, DescriptionCombo.Text, True)
            Exit Sub
        End If
        lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, "Done !!" & vbCrLf, Color.Blue)

        lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, "1) USB Sub-ID. . .", Color.Black)
        Read_FTDI_EEPROM_USBSubID(sEEPROM, sSubID, iResult)
        If iResult = 0 Then
            lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, sSubID & " Done !!" & vbCrLf, Color.Blue)
        Else
            lCurPos = InsertTextInRTB(FtRichTextBox1, lCurPos, "Failed !!" & vbCrLf, Color.Red)
        End If

        DLL.CloseDevice()
        System.Threading.Thread.Sleep(10)
    End Sub
End Class
