''' <summary>
''' USB identity of every programmer board. Each row is {description, serial, board name, USB
''' sub-ID}: description and serial open the board (B_Description, B_Serial), the board name is
''' the text offered in the board list, and the sub-ID is the "/S:" value kept in the board's USB
''' EEPROM. ProgramFTDI_EEPROM writes the same three values into a board.
''' </summary>
Module Chip_Board
    Public BD_ID()() As String
    Public BD_ID2()() As String

    ''' <summary>
    ''' Board_ID_LKT has no end test, so every board name that can be chosen needs a row. Rows 6
    ''' and 8 are read by index: a DC6688EDP-USB Rev2.0 board whose sub-ID equals row 6 takes the
    ''' controller path (as DCT-EDP Rev3.0 does), one equal to row 8 the direct path.
    ''' </summary>
    Sub Init_Board_ID()
        BD_ID = New String()() {
            New String() {"DCT-SLP", "DC190601", "DCT-SLP Rev3.3", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.2", "FFFF"},
            New String() {"DC6688SLP-USB", "DC150601", "DC6688SLP-USB Rev3.2", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.1", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.0", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev2.0", "FFFF"},
            New String() {"DCT-EDP", "DC190601", "DCT-EDP Rev3.0", "0300"},
            New String() {"FT2232D TEST", "DC190601", "FT2232D TEST Rev1.0", "0100"},
            New String() {"DC6688EDP-USB", "DC190601", "DC6688EDP-USB Rev2.0", "0200"}}
    End Sub

    ''' <summary>
    ''' The SLP boards, in the order Chk_DC6688SLP_Ver2 probes them. The scans stop at the last row,
    ''' whose description and board name are empty.
    ''' </summary>
    Sub Init_Board_ID2()
        BD_ID2 = New String()() {
            New String() {"DCT-SLP", "DC190601", "DCT-SLP Rev3.3", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.2", "FFFF"},
            New String() {"DC6688SLP-USB", "DC150601", "DC6688SLP-USB Rev3.2", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.1", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev3.0", "FFFF"},
            New String() {"DC6688SLP-USB", "DC190601", "DC6688SLP-USB Rev2.0", "FFFF"},
            New String() {"", "", "", ""}}
    End Sub
End Module
