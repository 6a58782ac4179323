''' <summary>
''' DC6688SLP-USB production initialization: writes the USB identity of the chosen SLP board
''' (description, serial and "/S:" sub-ID, a row of BD_ID2) into the attached board's USB EEPROM
''' through ProgramFTDI_EEPROM, which logs each step in the box and reads the ID back.
''' </summary>
Public Class MiscCtrlA
    Private lCurPos As Long

    ''' <summary>
    ''' Lists every BD_ID2 row up to the end marker. Two rows share a board name and differ by
    ''' serial, so the serial is shown too and the row is taken by its index.
    ''' </summary>
    Private Sub MiscCtrlA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0

        BoardCombo.Items.Clear()
        While BD_ID2(i)(2) <> Nothing
            BoardCombo.Items.Add(BD_ID2(i)(2) & " (" & BD_ID2(i)(1) & ")")
            i = i + 1
        End While
        BoardCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Result stays 0 on success; ProgramFTDI_EEPROM sets 7 (write), 8 (read-back differs) or 9
    ''' (board not opened).
    ''' </summary>
    Private Sub RunButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunButton.Click
        Dim k As Integer = BoardCombo.SelectedIndex
        Dim Result As Integer = 0

        FactoryBoardID.eDescription = BD_ID2(k)(0)
        FactoryBoardID.eSerial = BD_ID2(k)(1)
        FactoryBoardID.eSLP = BD_ID2(k)(2)
        FactoryBoardID.eSubID = BD_ID2(k)(3)

        RunButton.Enabled = False
        ProgramFTDI_EEPROM(MiscRichTextBox1, lCurPos, FactoryBoardID, Result)
        RunButton.Enabled = True
    End Sub
End Class
