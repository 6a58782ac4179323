Imports System.IO
Imports System.Text

Module Public2
    ''' <summary>
    ''' SLProg_DownloadSize1 and SLProg_DownloadSize2 set all three of these together, and the
    ''' program size is the only value in which they differ.
    ''' </summary>
    Public SLBoardProgramSize, SLBoardDataSize, SLBoardInfoSize As Int32 ' Programmer Board Flash Size
    Public Const SLBoardInfoByte As Int32 = 1024

    ''' <summary>
    ''' Set together by SPIProg_DownloadSize1; SPIProg_DownloadSize2 stores its pair in
    ''' ProjectProfileController.eFlashSize instead, so the two do not share storage.
    ''' </summary>
    Public SPIBoardProgramSize, SPIBoardDataSize As Int32 ' Programmer Board Flash Size
    Public SPIControllerProgramSize, SPIControllerDataSize As Int32 ' Controller Flash Size
    Public Const ControllerProgramSize As Int32 = 1024
    Public Const ControllerDataSize As Int32 = 0
    ''' <summary>
    ''' AnySLP_ReadSetting requests exactly this many bytes from the board, so every offset it
    ''' inspects (the highest is 135) has to stay below 512.
    ''' </summary>
    Public Const ControllerInfoByte As Int32 = 512

    ' Names this module uses for the shared temp files and result codes of Public1.
    Private Const PASS As Integer = EC_OK
    ''' <summary>
    ''' Roles in the board exchanges: WriteFileName carries the request or data sent to the board,
    ''' ReadFileName receives what the board returns, and CommandFileName and CommandFileName2 hold
    ''' the write and read lock commands built just before each exchange.
    ''' </summary>
    Private Const WriteFileName As String = File_E
    Private Const ReadFileName As String = File_T
    Private Const CommandFileName As String = File_N
    Private Const CommandFileName2 As String = File_S
    ''' <summary>
    ''' The On Error handlers of the Read_AT29LV_* functions set PASS26_Fail_Read and the one in
    ''' Auto2_Read_CmdA sets PASS29_Fail_Read, so a runtime exception during a read gets a different
    ''' code from an ordinary read failure (Stop_Read_Err).
    ''' </summary>
    Private Const PASS26_Fail_Read As Integer = EC_SLP_P4_Unknown
    Private Const PASS29_Fail_Read As Integer = EC_SLP_P3_Unknown
    ''' <summary>
    ''' Both trim names resolve to EC_Trim_Corrupt: one is handed to ShowErrB for the message, the
    ''' other is stored in iResult by the trim readers.
    ''' </summary>
    Private Const PASS31_No_Trim_value As Integer = EC_Trim_Corrupt
    Private Const Err31_FTDI_Eeprom_Not_found_Tr As Integer = EC_Trim_Corrupt
    Private Const PASS62_No_USBsubID As Integer = EC_USBSubID_Corrupt
    ''' <summary>
    ''' The read helpers set this for every ordinary failure: open error, command error, wrong reply
    ''' length or a nonzero status byte after the data.
    ''' </summary>
    Private Const Stop_Read_Err As Integer = 4 ' Stop, as in OwTmpF

#Region "Download Size Setting"
    ''' <summary>
    ''' Stores the SPI board's program and data sizes in the module fields; SPIProg_DownloadSize2
    ''' writes the same kind of pair into ProjectProfileController.eFlashSize instead.
    ''' </summary>
    Sub SPIProg_DownloadSize1(ByVal iProgSize As Int32, ByVal iDataSize As Int32)
        SPIBoardProgramSize = iProgSize
        SPIBoardDataSize = iDataSize
    End Sub
    Sub SPIProg_DownloadSize2(ByVal iProgSize As Int32, ByVal iDataSize As Int32)
        ProjectProfileController.eFlashSize.eProgSize = iProgSize
        ProjectProfileController.eFlashSize.eDataSize = iDataSize
    End Sub
    ''' <summary>
    ''' The "- 0 * 1024" and "- 0 * 128" terms are zero, so this sets 6144 program bytes, 960 data
    ''' bytes and 64 info bytes.
    ''' </summary>
    Sub SLProg_DownloadSize1()
        SLBoardProgramSize = 6144 - 0 * 1024
        SLBoardDataSize = 960 - 0 * 128
        SLBoardInfoSize = 64
    End Sub
    ''' <summary>
    ''' Same as SLProg_DownloadSize1 except the program area: 6144 / 2 is the Double 3072, which
    ''' converts to Int32 3072 exactly.
    ''' </summary>
    Sub SLProg_DownloadSize2()
        SLBoardProgramSize = 6144 / 2 - 0 * 1024
        SLBoardDataSize = 960 - 0 * 128
        SLBoardInfoSize = 64
    End Sub
#End Region

    ''' <summary>
    ''' Copies six bytes, BufferLock(3) through BufferLock(8), into BufferWholeBodyTx(0) through
    ''' (5); the source is offset by three, so BufferLock must be filled before this runs and hold
    ''' at least nine elements.
    ''' </summary>
    Sub LoadCustomerInfo1()
        BufferWholeBodyTx(0) = BufferLock(3)
        BufferWholeBodyTx(1) = BufferLock(4)
        BufferWholeBodyTx(2) = BufferLock(5)
        BufferWholeBodyTx(3) = BufferLock(6)
        BufferWholeBodyTx(4) = BufferLock(7)
        BufferWholeBodyTx(5) = BufferLock(8)
    End Sub

    ''' <summary>
    ''' Writes the five clock-select bytes at BufferWholeBodyTx(32) to (36) for the global
    ''' SelectWhichFrequency and then saves the whole buffer to WriteFileName in
    ''' ProgramDirectoryPath, so every other part of the buffer must already be in place before the
    ''' call.
    ''' </summary>
    Sub LoadClockSelectionToWholwBodyTx()
        ' The frequency is turned into a String and then compared with numeric Case values; with
        ' Option Strict off the text is converted back to a number for each comparison, so
        ' matching is exact and an unlisted value such as 13 falls through to Case Else.
        Select Case CStr(SelectWhichFrequency)
            ' Tested first, so any value below 3 (for example 2.5) takes this entry; it is the
            ' only entry that sets byte 36 to &H1 instead of &HFF.
            Case Is < 3.0F
                '2MHz to 3 MHz
                '40nS	5MHz x (24+1368;24+263-736+6.75)
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                '125nS	2MHz x (24+9-0+5.75)
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H2E
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &H1
            ' Same first four bytes as the below-3 entry; only byte 36 differs.
            Case 3
                '(46 - 7) * 0.083333 = 3.2500 uS = 307693Hz
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H2E
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 3.58
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H39
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HE
                BufferWholeBodyTx(36) = &HFF
            Case 3.6864
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H28
                BufferWholeBodyTx(36) = &HFF
            ' These bytes (06 1E 00 04 FF) are also the Case Else default, so an unlisted
            ' frequency is set up exactly like 4 MHz.
            Case 4
                '19.25nS = 51948.1 Hz	4MHz x ((29+4)*4=132)	(132/8)*1.5=24.75nS	51515 Hz
                '88nS = 11363.6 Hz					88.25nS = 11333 Hz   RD Spec. Hz according to PROM Spec.
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &H1E
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            Case 4.032
                '22.3nS	4.032MHz x (0);(9-8)*0.25=250nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H30
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HD
                BufferWholeBodyTx(36) = &HFF
            Case 5
                '15.75nS = 63492 Hz		5MHz x ((24+4*5=44))			65868 Hz
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &H1E
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 5.0688
                '116nS		1/5.0688M = 197.3nS; 8*197.3= 1579nS high
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H3A
                BufferWholeBodyTx(36) = &HFF
            Case 6
                '51.5nS		10nS x (4*R6(6+1)+59(56+1)=81)	486
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H16
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 7.3728
                '(51.5nS)		1/7.3728M = 135.6nS; 4*135.6nS= 542nS high; 11 x 135.6nS=1492
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H58
                BufferWholeBodyTx(36) = &HFF
            Case 7.732523
                '17.3323nS
                BufferWholeBodyTx(32) = &H5 : BufferWholeBodyTx(33) = &H5C : BufferWholeBodyTx(34) = &H0 : BufferWholeBodyTx(35) = &H2D : BufferWholeBodyTx(36) = &HFF
            Case 8
                '72.5nS		5nS x (2*R14(14+1)+59(56+1)=89)	434
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &HE
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            Case 8.064
                ' 124 nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HD
                BufferWholeBodyTx(36) = &HFF 'The value of the register determined by the required frequency
            Case 8.192
                '122nS		8nS x (23+1=24*4=96-7)	622.5
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H49
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H38
                BufferWholeBodyTx(36) = &HFF
            Case 9.216
                ' 108.5 nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H10
                BufferWholeBodyTx(36) = &HFF
            Case 10
                '94nS 	1nS x (4*Q14(14+1)+59(56+1)=119)	469
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &HE
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 11.0592
                '90.375 nS (7.3782uS/90.375nS = 81.628)
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H88
                BufferWholeBodyTx(36) = &HFF
            Case 11.2896
                '88.5736 nS (7.3781uS/88.5736nS = 83.3167)
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H8B
                BufferWholeBodyTx(36) = &HFF
            Case 12
                '83.3nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 12.288
                '81.38uS/81.38nS = 1000
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H18
                BufferWholeBodyTx(36) = &HFF
            Case 12.5
                '83.3 x (59 + 3*4 + 6)
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &H16
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H11
                BufferWholeBodyTx(36) = &HFF
            Case 14
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H6
                BufferWholeBodyTx(36) = &HFF
            Case 14.318182
                'RST/RX timer uS=1xTCLK; RST/TX timer uS=11710;T_Rate=14
                'ran 1xTCLK(bit time)uS=69.8335; RST/TX timer uS=11710; x 168 cycles.
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &H56
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H61
                BufferWholeBodyTx(36) = &HFF
            Case 14.7456
                '(67.8336 nS; (121/67.8336)*120=214.1258))
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HB8
                BufferWholeBodyTx(36) = &HFF
            Case 15
                '66.7uS=14.99nS
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 16
                '50.375 nS
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &H6
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            Case 16.128
                ' 62 nS
                BufferWholeBodyTx(32) = &H0
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H22
                BufferWholeBodyTx(36) = &HFF
            Case 18.432
                '54.25 nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H10
                BufferWholeBodyTx(36) = &HFF
            Case 20
                ' 49.4375nS
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &H6
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 20.2752
                ' 49.4375nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7C
                BufferWholeBodyTx(36) = &HFF
            Case 22.1184
                ' 45.2083 nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H88
                BufferWholeBodyTx(36) = &HFF
            Case 22.1818
                '45.0727nS
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &H1F
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H35
                BufferWholeBodyTx(36) = &HFF
            Case 24
                ' 41.625 nS
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &H4
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            Case 24.576
                ' 40.69 nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H17
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H18
                BufferWholeBodyTx(36) = &HFF
            Case 25
                '39.75 nS
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H11
                BufferWholeBodyTx(36) = &HFF
            Case 26.657851
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H77
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HA0
                BufferWholeBodyTx(36) = &HFF
            Case 27
                '37.037037 nS {37.1333nS}
                BufferWholeBodyTx(32) = &H7
                BufferWholeBodyTx(33) = &HE
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H13
                BufferWholeBodyTx(36) = &HFF
            Case 28
                ' 35.75 nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H6
                BufferWholeBodyTx(36) = &HFF
            Case 28.224
                '35.4167nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H62
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H8B
                BufferWholeBodyTx(36) = &HFF
            Case 29
                '34.4803 nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &H16
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H15
                BufferWholeBodyTx(36) = &HFF
            Case 29.4912
                '33.9023 nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H7B
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &HB8
                BufferWholeBodyTx(36) = &HFF
            Case 30
                ' 33.375 nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &HA
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 32
                ' 31.375nS
                BufferWholeBodyTx(32) = &H4
                BufferWholeBodyTx(33) = &H7
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 33.333333
                '29.9ns
                BufferWholeBodyTx(32) = &H2
                BufferWholeBodyTx(33) = &H7
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H11
                BufferWholeBodyTx(36) = &HFF
            Case 36
                '27.7500 nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &H6
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            Case 40
                ' 24.875nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &H7
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H7
                BufferWholeBodyTx(36) = &HFF
            Case 48
                ' 20.875 nS
                BufferWholeBodyTx(32) = &H3
                BufferWholeBodyTx(33) = &H4
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
            ' Any frequency not matched above, including one that differs from a listed value only
            ' in a late decimal, gets the 4 MHz bytes; byte 34 is 0 in every entry of the table.
            Case Else
                BufferWholeBodyTx(32) = &H6
                BufferWholeBodyTx(33) = &H1E
                BufferWholeBodyTx(34) = &H0
                BufferWholeBodyTx(35) = &H4
                BufferWholeBodyTx(36) = &HFF
        End Select

        ' The full buffer is saved, not only bytes 32 to 36, so the file also reflects whatever
        ' else BufferWholeBodyTx holds at this moment.
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferWholeBodyTx)
    End Sub

    ''' <summary>
    ''' Same frequency table as the parameterless overload, but the bytes go into the caller's
    ''' BufferA and that array is saved instead of BufferWholeBodyTx; BufferA needs at least 37
    ''' elements.
    ''' </summary>
    Sub LoadClockSelectionToWholwBodyTx(ByRef BufferA() As Byte)
        Select Case CStr(SelectWhichFrequency)
            ' The three overloads keep separate copies of this table, so a new frequency or
            ' changed byte has to be entered in all three to keep them in step.
            Case Is < 3.0F
                '2MHz to 3 MHz
                '40nS	5MHz x (24+1368;24+263-736+6.75)
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                '125nS	2MHz x (24+9-0+5.75)
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferA(32) = &H0
                BufferA(33) = &H2E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &H1
            Case 3
                '(46 - 7) * 0.083333 = 3.2500 uS = 307693Hz
                BufferA(32) = &H0
                BufferA(33) = &H2E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 3.58
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                BufferA(32) = &H0
                BufferA(33) = &H39
                BufferA(34) = &H0
                BufferA(35) = &HE
                BufferA(36) = &HFF
            Case 3.6864
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H28
                BufferA(36) = &HFF
            Case 4
                '19.25nS = 51948.1 Hz	4MHz x ((29+4)*4=132)	(132/8)*1.5=24.75nS	51515 Hz
                '88nS = 11363.6 Hz					88.25nS = 11333 Hz   RD Spec. Hz according to PROM Spec.
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 4.032
                '22.3nS	4.032MHz x (0);(9-8)*0.25=250nS
                BufferA(32) = &H0
                BufferA(33) = &H30
                BufferA(34) = &H0
                BufferA(35) = &HD
                BufferA(36) = &HFF
            Case 5
                '15.75nS = 63492 Hz		5MHz x ((24+4*5=44))			65868 Hz
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 5.0688
                '116nS		1/5.0688M = 197.3nS; 8*197.3= 1579nS high
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H3A
                BufferA(36) = &HFF
            Case 6
                '51.5nS		10nS x (4*R6(6+1)+59(56+1)=81)	486
                BufferA(32) = &H0
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 7.3728
                '(51.5nS)		1/7.3728M = 135.6nS; 4*135.6nS= 542nS high; 11 x 135.6nS=1492
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H58
                BufferA(36) = &HFF
            Case 7.732523
                '17.3323nS
                BufferA(32) = &H5 : BufferA(33) = &H5C : BufferA(34) = &H0 : BufferA(35) = &H2D : BufferA(36) = &HFF
            Case 8
                '72.5nS		5nS x (2*R14(14+1)+59(56+1)=89)	434
                BufferA(32) = &H6
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 8.064
                ' 124 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &HD
                BufferA(36) = &HFF 'The value of the register determined by the required frequency
            Case 8.192
                '122nS		8nS x (23+1=24*4=96-7)	622.5
                BufferA(32) = &H0
                BufferA(33) = &H49
                BufferA(34) = &H0
                BufferA(35) = &H38
                BufferA(36) = &HFF
            Case 9.216
                ' 108.5 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H10
                BufferA(36) = &HFF
            Case 10
                '94nS 	1nS x (4*Q14(14+1)+59(56+1)=119)	469
                BufferA(32) = &H6
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 11.0592
                '90.375 nS (7.3782uS/90.375nS = 81.628)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H88
                BufferA(36) = &HFF
            Case 11.2896
                '88.5736 nS (7.3781uS/88.5736nS = 83.3167)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H8B
                BufferA(36) = &HFF
            Case 12
                '83.3nS
                BufferA(32) = &H0
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 12.288
                '81.38uS/81.38nS = 1000
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H18
                BufferA(36) = &HFF
            Case 12.5
                '83.3 x (59 + 3*4 + 6)
                BufferA(32) = &H2
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 14
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H6
                BufferA(36) = &HFF
            Case 14.318182
                'RST/RX timer uS=1xTCLK; RST/TX timer uS=11710;T_Rate=14
                'ran 1xTCLK(bit time)uS=69.8335; RST/TX timer uS=11710; x 168 cycles.
                BufferA(32) = &H2
                BufferA(33) = &H56
                BufferA(34) = &H0
                BufferA(35) = &H61
                BufferA(36) = &HFF
            Case 14.7456
                '(67.8336 nS; (121/67.8336)*120=214.1258))
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &HB8
                BufferA(36) = &HFF
            Case 15
                '66.7uS=14.99nS
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 16
                '50.375 nS
                BufferA(32) = &H6
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 16.128
                ' 62 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H22
                BufferA(36) = &HFF
            Case 18.432
                '54.25 nS
                BufferA(32) = &H4
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H10
                BufferA(36) = &HFF
            Case 20
                ' 49.4375nS
                BufferA(32) = &H6
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 20.2752
                ' 49.4375nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H7C
                BufferA(36) = &HFF
            Case 22.1184
                ' 45.2083 nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H88
                BufferA(36) = &HFF
            Case 22.1818
                '45.0727nS
                BufferA(32) = &H2
                BufferA(33) = &H1F
                BufferA(34) = &H0
                BufferA(35) = &H35
                BufferA(36) = &HFF
            Case 24
                ' 41.625 nS
                BufferA(32) = &H2
                BufferA(33) = &H4
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 24.576
                ' 40.69 nS
                BufferA(32) = &H4
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H18
                BufferA(36) = &HFF
            Case 25
                '39.75 nS
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 26.657851
                BufferA(32) = &H4
                BufferA(33) = &H77
                BufferA(34) = &H0
                BufferA(35) = &HA0
                BufferA(36) = &HFF
            Case 27
                '37.037037 nS {37.1333nS}
                BufferA(32) = &H7
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H13
                BufferA(36) = &HFF
            Case 28
                ' 35.75 nS
                BufferA(32) = &H3
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H6
                BufferA(36) = &HFF
            Case 28.224
                '35.4167nS
                BufferA(32) = &H4
                BufferA(33) = &H62
                BufferA(34) = &H0
                BufferA(35) = &H8B
                BufferA(36) = &HFF
            Case 29
                '34.4803 nS
                BufferA(32) = &H3
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H15
                BufferA(36) = &HFF
            Case 29.4912
                '33.9023 nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &HB8
                BufferA(36) = &HFF
            Case 30
                ' 33.375 nS
                BufferA(32) = &H3
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 32
                ' 31.375nS
                BufferA(32) = &H4
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 33.333333
                '29.9ns
                BufferA(32) = &H2
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 36
                '27.7500 nS
                BufferA(32) = &H3
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 40
                ' 24.875nS
                BufferA(32) = &H3
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 48
                ' 20.875 nS
                BufferA(32) = &H3
                BufferA(33) = &H4
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case Else
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
        End Select

        ' The caller's BufferA replaces the current WriteFileName contents, so the next exchange
        ' sends this array.
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)
    End Sub

    ''' <summary>
    ''' Takes the frequency from ProfileTarget.eSelectWhichFrequency instead of the global
    ''' SelectWhichFrequency; the table, the writes into BufferA and the save are otherwise the same
    ''' as in the overload above.
    ''' </summary>
    Sub LoadClockSelectionToWholwBodyTx(ByRef ProfileTarget As ProjectProfile, ByRef BufferA() As Byte)
        ' Val1 is a String, so the Case comparisons below convert it back to a number, the same
        ' exact matching the CStr-based overloads get.
        Dim Val1 As String = ProfileTarget.eSelectWhichFrequency
        Select Case Val1
            Case Is < 3.0F
                '2MHz to 3 MHz
                '40nS	5MHz x (24+1368;24+263-736+6.75)
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                '125nS	2MHz x (24+9-0+5.75)
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferA(32) = &H0
                BufferA(33) = &H2E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &H1
            Case 3
                '(46 - 7) * 0.083333 = 3.2500 uS = 307693Hz
                BufferA(32) = &H0
                BufferA(33) = &H2E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 3.58
                '57nS	3.58MHz x (0);(14-13)*0.25=500nS
                BufferA(32) = &H0
                BufferA(33) = &H39
                BufferA(34) = &H0
                BufferA(35) = &HE
                BufferA(36) = &HFF
            Case 3.6864
                '123nS	3.6864MHz x (96-3-0+11.75)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H28
                BufferA(36) = &HFF
            Case 4
                '19.25nS = 51948.1 Hz	4MHz x ((29+4)*4=132)	(132/8)*1.5=24.75nS	51515 Hz
                '88nS = 11363.6 Hz					88.25nS = 11333 Hz   RD Spec. Hz according to PROM Spec.
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 4.032
                '22.3nS	4.032MHz x (0);(9-8)*0.25=250nS
                BufferA(32) = &H0
                BufferA(33) = &H30
                BufferA(34) = &H0
                BufferA(35) = &HD
                BufferA(36) = &HFF
            Case 5
                '15.75nS = 63492 Hz		5MHz x ((24+4*5=44))			65868 Hz
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 5.0688
                '116nS		1/5.0688M = 197.3nS; 8*197.3= 1579nS high
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H3A
                BufferA(36) = &HFF
            Case 6
                '51.5nS		10nS x (4*R6(6+1)+59(56+1)=81)	486
                BufferA(32) = &H0
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 7.3728
                '(51.5nS)		1/7.3728M = 135.6nS; 4*135.6nS= 542nS high; 11 x 135.6nS=1492
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H58
                BufferA(36) = &HFF
            Case 7.732523
                '17.3323nS
                BufferA(32) = &H5 : BufferA(33) = &H5C : BufferA(34) = &H0 : BufferA(35) = &H2D : BufferA(36) = &HFF
            Case 8
                '72.5nS		5nS x (2*R14(14+1)+59(56+1)=89)	434
                BufferA(32) = &H6
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 8.064
                ' 124 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &HD
                BufferA(36) = &HFF 'The value of the register determined by the required frequency
            Case 8.192
                '122nS		8nS x (23+1=24*4=96-7)	622.5
                BufferA(32) = &H0
                BufferA(33) = &H49
                BufferA(34) = &H0
                BufferA(35) = &H38
                BufferA(36) = &HFF
            Case 9.216
                ' 108.5 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H10
                BufferA(36) = &HFF
            Case 10
                '94nS 	1nS x (4*Q14(14+1)+59(56+1)=119)	469
                BufferA(32) = &H6
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 11.0592
                '90.375 nS (7.3782uS/90.375nS = 81.628)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H88
                BufferA(36) = &HFF
            Case 11.2896
                '88.5736 nS (7.3781uS/88.5736nS = 83.3167)
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H8B
                BufferA(36) = &HFF
            Case 12
                '83.3nS
                BufferA(32) = &H0
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 12.288
                '81.38uS/81.38nS = 1000
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H18
                BufferA(36) = &HFF
            Case 12.5
                '83.3 x (59 + 3*4 + 6)
                BufferA(32) = &H2
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 14
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H6
                BufferA(36) = &HFF
            Case 14.318182
                'RST/RX timer uS=1xTCLK; RST/TX timer uS=11710;T_Rate=14
                'ran 1xTCLK(bit time)uS=69.8335; RST/TX timer uS=11710; x 168 cycles.
                BufferA(32) = &H2
                BufferA(33) = &H56
                BufferA(34) = &H0
                BufferA(35) = &H61
                BufferA(36) = &HFF
            Case 14.7456
                '(67.8336 nS; (121/67.8336)*120=214.1258))
                BufferA(32) = &H0
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &HB8
                BufferA(36) = &HFF
            Case 15
                '66.7uS=14.99nS
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 16
                '50.375 nS
                BufferA(32) = &H6
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 16.128
                ' 62 nS
                BufferA(32) = &H0
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H22
                BufferA(36) = &HFF
            Case 18.432
                '54.25 nS
                BufferA(32) = &H4
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H10
                BufferA(36) = &HFF
            Case 20
                ' 49.4375nS
                BufferA(32) = &H6
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 20.2752
                ' 49.4375nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H7C
                BufferA(36) = &HFF
            Case 22.1184
                ' 45.2083 nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &H88
                BufferA(36) = &HFF
            Case 22.1818
                '45.0727nS
                BufferA(32) = &H2
                BufferA(33) = &H1F
                BufferA(34) = &H0
                BufferA(35) = &H35
                BufferA(36) = &HFF
            Case 24
                ' 41.625 nS
                BufferA(32) = &H2
                BufferA(33) = &H4
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 24.576
                ' 40.69 nS
                BufferA(32) = &H4
                BufferA(33) = &H17
                BufferA(34) = &H0
                BufferA(35) = &H18
                BufferA(36) = &HFF
            Case 25
                '39.75 nS
                BufferA(32) = &H2
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 26.657851
                BufferA(32) = &H4
                BufferA(33) = &H77
                BufferA(34) = &H0
                BufferA(35) = &HA0
                BufferA(36) = &HFF
            Case 27
                '37.037037 nS {37.1333nS}
                BufferA(32) = &H7
                BufferA(33) = &HE
                BufferA(34) = &H0
                BufferA(35) = &H13
                BufferA(36) = &HFF
            Case 28
                ' 35.75 nS
                BufferA(32) = &H3
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H6
                BufferA(36) = &HFF
            Case 28.224
                '35.4167nS
                BufferA(32) = &H4
                BufferA(33) = &H62
                BufferA(34) = &H0
                BufferA(35) = &H8B
                BufferA(36) = &HFF
            Case 29
                '34.4803 nS
                BufferA(32) = &H3
                BufferA(33) = &H16
                BufferA(34) = &H0
                BufferA(35) = &H15
                BufferA(36) = &HFF
            Case 29.4912
                '33.9023 nS
                BufferA(32) = &H4
                BufferA(33) = &H7B
                BufferA(34) = &H0
                BufferA(35) = &HB8
                BufferA(36) = &HFF
            Case 30
                ' 33.375 nS
                BufferA(32) = &H3
                BufferA(33) = &HA
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 32
                ' 31.375nS
                BufferA(32) = &H4
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 33.333333
                '29.9ns
                BufferA(32) = &H2
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H11
                BufferA(36) = &HFF
            Case 36
                '27.7500 nS
                BufferA(32) = &H3
                BufferA(33) = &H6
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case 40
                ' 24.875nS
                BufferA(32) = &H3
                BufferA(33) = &H7
                BufferA(34) = &H0
                BufferA(35) = &H7
                BufferA(36) = &HFF
            Case 48
                ' 20.875 nS
                BufferA(32) = &H3
                BufferA(33) = &H4
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
            Case Else
                BufferA(32) = &H6
                BufferA(33) = &H1E
                BufferA(34) = &H0
                BufferA(35) = &H4
                BufferA(36) = &HFF
        End Select

        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)
    End Sub

#Region "Tools"
    ''' <summary>
    ''' Maps a voltage to a byte step on a linear scale of about 0.0125503 V per step starting at
    ''' 1.4212416 V. Example: 3.004 becomes 3.009 and is rounded to 3.01; (3.01 - 1.42124) /
    ''' 0.012550 is about 126.59, plus 0.5 gives 127.09, so the byte is 127.
    ''' </summary>
    Function LoadProgramVoltageB(ByVal Voltage As Single) As Byte 'New method
        Dim NewA As Double
        Dim NewB As Double
        Dim iVal As Integer
        ' Adding 0.005 before rounding to two decimals pushes any value past a hundredth up to the
        ' next one, for example 3.001 becomes 3.01 where plain rounding would give 3.00.
        Voltage = Math.Round(Voltage + 5.0E-03, 2)
        NewA = 0.012550335570469797
        NewB = 1.4212416107382553
        ' Math.Round with no mode given rounds an exact half to the even whole number.
        iVal = Math.Round((Voltage - NewB) / NewA + 0.5)
        ' Only the top is clamped: from about 4.62 V upward (1.42124 + 255 steps) the step would
        ' exceed 255, so the range CheckVoltageTextBox accepts, up to just under 5 V, ends at 255;
        ' the lower end relies on callers passing more than NewB.
        If iVal > 255 Then iVal = 255
        LoadProgramVoltageB = iVal
    End Function

    ''' <summary>
    ''' Same constants and steps as LoadProgramVoltageB, so both return the same byte for the same
    ''' input.
    ''' </summary>
    Function LoadProgramVoltage(ByVal Voltage As Single) As Byte 'Old
        Dim NewA As Double
        Dim NewB As Double
        Dim iVal As Integer
        Voltage = Math.Round(Voltage + 5.0E-03, 2)
        NewA = 0.012550335570469797
        NewB = 1.4212416107382553
        iVal = Math.Round((Voltage - NewB) / NewA + 0.5)
        If iVal > 255 Then iVal = 255
        LoadProgramVoltage = iVal
    End Function

    ''' <summary>
    ''' Accepts the text only if it parses as a Decimal and, read as a Single, lies strictly between
    ''' 1.4212416 and 5; on success it stores the value in the global ProgramVoltage and returns 0,
    ''' otherwise it reports through DisplayErrMessage and returns 1. Example: "4.99" passes, "5"
    ''' and "1.42" fail.
    ''' </summary>
    Function CheckVoltageTextBox(ByVal TextBoxA As TextBox) As Integer
        Dim MinVoltage As Double
        Dim NewVoltage As Single

        Dim Result As Decimal
        ' The empty If branch makes a failed parse skip straight to the error report below.
        If Decimal.TryParse(TextBoxA.Text, Result) = False Then
        Else
            ' Single.Parse runs only after Decimal.TryParse succeeded, so it does not see
            ' non-numeric text.
            NewVoltage = Single.Parse(TextBoxA.Text)
            MinVoltage = 1.4212416107382553
            ' The lower bound is the base of the LoadProgramVoltage scale, so an accepted value
            ' never maps below step 0 there; And evaluates both comparisons.
            If NewVoltage < 5 And NewVoltage > CSng(MinVoltage) Then
                'programming voltage value
                ProgramVoltage = NewVoltage
                Return 0
            End If
        End If
        ' Reached on a parse failure or an out-of-range value; ShowMsgMode decides whether this
        ' becomes a message box or an ERRORn line in sFile_SYS.
        DisplayErrMessage(ShowMsgMode, "Programming Voltage value not valid!", sFile_SYS, ErrLineNo)
        CheckVoltageTextBox = 1
    End Function

    ''' <summary>
    ''' Same check as the one-argument overload, but the accepted value goes to the ByRef Voltage
    ''' and the global ProgramVoltage is left alone; Voltage is unchanged whenever 1 is returned.
    ''' </summary>
    Function CheckVoltageTextBox(ByVal TextBoxA As TextBox, ByRef Voltage As Single) As Integer
        Dim MinVoltage As Double
        Dim NewVoltage As Single

        Dim Result As Decimal
        If Decimal.TryParse(TextBoxA.Text, Result) = False Then
        Else
            NewVoltage = Single.Parse(TextBoxA.Text)
            MinVoltage = 1.4212416107382553
            If NewVoltage < 5 And NewVoltage > CSng(MinVoltage) Then
                'programming voltage value
                Voltage = NewVoltage
                Return 0
            End If
        End If
        DisplayErrMessage(ShowMsgMode, "Programming Voltage value not valid!", sFile_SYS, ErrLineNo)
        CheckVoltageTextBox = 1
    End Function

    ''' <summary>
    ''' Copies each character's Asc code into BufferWholeBodyTx from index Start on, one byte per
    ''' character. Example: "AB" with Start = 40 puts 65 at index 40 and 66 at 41. No terminator is
    ''' written, the buffer must reach Start + Len - 1, and an empty string writes nothing.
    ''' </summary>
    Sub StringToCharArray(ByRef StringA As String, ByRef Start As Integer)
        Dim i As Long
        Dim iLen As Int32 = Len(StringA)
        Dim sVal As String
        Dim bytVal As Byte

        For i = 1 To iLen
            sVal = Mid(StringA, i, 1)
            bytVal = Asc(sVal)
            BufferWholeBodyTx(Start + i - 1) = bytVal
        Next i
    End Sub

    ''' <summary>
    ''' Same copy into the caller's BufferA instead of BufferWholeBodyTx; CharArrayToString does the
    ''' reverse.
    ''' </summary>
    Sub StringToCharArray(ByRef StringA As String, ByRef Start As Integer, ByRef BufferA() As Byte)
        Dim i As Long
        Dim iLen As Int32 = Len(StringA)
        Dim sVal As String
        Dim bytVal As Byte

        For i = 1 To iLen
            sVal = Mid(StringA, i, 1)
            bytVal = Asc(sVal)
            BufferA(Start + i - 1) = bytVal
        Next i
    End Sub

    ''' <summary>
    ''' Builds a string of iSize characters from BufferA(Start) onward, each byte becoming the
    ''' character with that code, so bytes 72 and 105 give "Hi"; zero bytes are kept as characters,
    ''' and iSize 0 gives an empty string.
    ''' </summary>
    Function CharArrayToString(ByRef BufferA() As Byte, ByRef Start As Integer, ByRef iSize As Integer) As String
        Dim i As Long
        Dim TmpString As String = ""

        For i = Start To Start + iSize - 1
            TmpString = TmpString + Convert.ToChar(Convert.ToUInt32(BufferA(i), 10))
        Next
        Return TmpString

    End Function

#End Region

#Region "List Search"
    ''' <summary>
    ''' Linear scan returning the index of the first item equal to k, or -1 when there is none, so
    ''' with duplicates the earliest one wins.
    ''' </summary>
    Function SearchListIndex(ByVal Combo As ComboBox, ByVal k As String) As Integer
        Dim i As Integer

        For i = 0 To Combo.Items.Count - 1
            If Combo.Items.Item(i) = k Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Same first-match search over a String array, -1 when k is absent.
    ''' </summary>
    Function SearchListIndex2(ByVal mArray() As String, ByVal k As String) As Integer
        Dim i As Integer

        For i = 0 To mArray.Length - 1
            If mArray(i) = k Then
                Return i
            End If
        Next i
        Return -1
    End Function
#End Region

#Region "File Utility"
    ''' <summary>
    ''' Writes a file of FileSize zero bytes after deleting any existing one; FileSize 0 makes an
    ''' array with upper bound -1, which is empty, so the file is created with length 0.
    ''' </summary>
    Sub CreatFile(ByVal FileName As String, ByVal FileSize As Int64)
        Dim DataBuffer(FileSize - 1) As Byte
        If FileManage.FExists(FileName) Then FileManage.DeleteFile(FileName)
        My.Computer.FileSystem.WriteAllBytes(FileName, DataBuffer, False)
    End Sub

    ''' <summary>
    ''' ProjectSetting.SearchText2 finds the "Part No:" entry among the project file lines sF and
    ''' returns its value through sPartN_ProjectFile; the result is True only when the entry is
    ''' found and equals sPartN_Keil exactly.
    ''' </summary>
    Function ChkPN_Match(ByVal sPartN_Keil As String, ByVal sF() As String) As Boolean 'Check match project setting part no with applocation
        Dim iLineNo As Integer
        Dim sPartN_ProjectFile As String = ""
        If ProjectSetting.SearchText2(sF, "Part No:", sPartN_ProjectFile, iLineNo) Then
            If sPartN_Keil = sPartN_ProjectFile Then
                Return True
            End If
        End If
        Return False

    End Function

    Function Chk_DC6688SLP_Ver() As Int32
        Dim SLBoardState As Integer

        Return SLBoardState
    End Function

    ''' <summary>
    ''' Walks the Chip_Board.BD_ID2 rows (description, serial, SLP name) until a row with an empty
    ''' description, briefly opening each board to see which one answers. The first board that opens
    ''' with PASS has its three fields copied into BoardID and the loop stops; otherwise the last
    ''' status is returned and BoardID stays as it was.
    ''' </summary>
    Function Chk_DC6688SLP_Ver2(ByRef BoardID As Board_USB_ID) As Int32
        Dim SLBoardState As Integer
        Dim i As Integer = 0
        ' An empty first row means no attempt is made and the Integer default 0 is returned.
        Do While Chip_Board.BD_ID2(i)(0) <> ""
            Dim sDescript As String = Chip_Board.BD_ID2(i)(0)
            Dim sSerial As String = Chip_Board.BD_ID2(i)(1)
            Dim sSLP As String = Chip_Board.BD_ID2(i)(2)

            ' Opened with OpenDevice5 and closed with CloseDevice3, the same pairing
            ' Auto2_Read_CmdA uses; the close follows immediately whether or not the open
            ' succeeded, since this call only probes the board.
            SLBoardState = DLL.OpenDevice5(sDescript, sSerial, 2UI)
            DLL.CloseDevice3()
            If SLBoardState = PASS Then
                BoardID.eDescription = sDescript
                BoardID.eSerial = sSerial
                BoardID.eSLP = sSLP
                Exit Do
            End If
            ' A one-second pause follows every failed probe, so when no board answers a table of N
            ' rows takes about N seconds.
            Threading.Thread.Sleep(1000)
            i += 1
        Loop

        Return SLBoardState

    End Function

    ''' <summary>
    ''' When OwTmp is set, write-user.tmp in the program directory replaces write.tmp before a run;
    ''' a missing file gives AutoResult 4, the same value as Stop_Read_Err, and False. Otherwise
    ''' AutoResult is reset to PASS and True is returned.
    ''' </summary>
    Function OwTmpF() As Boolean 'INI
        If OwTmp Then
            If Not File.Exists(ProgramDirectoryPath & "\write-user.tmp") Then
                DisplayErrMessage(ShowMsgMode, "write-user.tmp not found!", sFile_SYS, ErrLineNo)
                AutoResult = 4 'Stop
                Return False
            End If
            ' Overwrite is True, so an existing write.tmp is replaced rather than raising an
            ' exception.
            IO.File.Copy(ProgramDirectoryPath & "\write-user.tmp", ProgramDirectoryPath & "\write.tmp", True)
        End If
        ' Pass refers to the PASS constant, since Visual Basic names are case-insensitive.
        AutoResult = Pass
        Return True
    End Function

    ''' <summary>
    ''' Combines two bytes high-first into one value: cA = &amp;H12 and cB = &amp;H34 give
    ''' &amp;H1234 (4660), and the largest possible result is 65535 from &amp;HFF, &amp;HFF.
    ''' </summary>
    Function GetTrimValue(ByVal cA As Byte, ByVal cB As Byte) As Int64
        'cA, cB -> return to 24bit hex value
        Dim iVal As Int32
        ' cA * 256 is evaluated as Integer, so &HFF * 256 does not overflow the Byte range.
        iVal = cA * 256 + cB
        Return iVal
    End Function
#End Region

#Region "Version adjust"
    ''' <summary>
    ''' Picks a size value from family, device and part number: 8 for DC6288FT and DC6288FO, 15 for
    ''' the four named DC6688 F2/FST devices, 6 or 8 for the listed DC6688FLT parts, 8 for the two
    ''' listed DC6688BT parts, and 6 elsewhere. Example: DC6688 / DC6688FLT / DC6688FL32TT gives 8.
    ''' </summary>
    Function CustomFileSize(ByVal sFamily As String, ByVal sDevice As String, ByVal sPartNo As String) As Int32
        'DC6288FT adjust
        If sFamily = "DC6288" Then
            If sDevice = "DC6288FT" Then
                CustomFileSize = 8
            ElseIf sDevice = "DC6288FO" Then
                CustomFileSize = 8
            Else
                CustomFileSize = 6
            End If
        ElseIf sFamily = "DC6388" Then
            CustomFileSize = 6
        ElseIf sFamily = "DC6688" Then
            Select Case sDevice
                Case "DC6688BT"
                    ' A DC6688BT part that is not in this list assigns nothing, so the function
                    ' returns its Int32 default 0 rather than 6.
                    Select Case sPartNo
                        Case "DC6688BT96UZ", "DC6688BT32UL"
                            CustomFileSize = 8
                    End Select
                Case "DC6688F2SPN", "DC6688F2STR", "DC6688F2T", "DC6688FST"
                    CustomFileSize = 15
                Case "DC6688FLT"
                    ' Likewise, an unlisted DC6688FLT part number leaves the result at 0.
                    Select Case sPartNo
                        Case "DC6688FL96TE/TET", "DC6688FL64TE/TET"
                            CustomFileSize = 6
                        Case "DC6688FL96TH4", "DC6688FL32TH6(ES_B6)", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                            CustomFileSize = 8
                    End Select
                Case Else
                    CustomFileSize = 6
            End Select
        Else
            CustomFileSize = 6
        End If
    End Function
#End Region

    ''' <summary>
    ''' Finds CmdHead in CmdLine, keeps the text up to the next " /", and returns what follows the
    ''' first colon. Example: "/SLPA /TM:1A2B /S:07" with "/TM" is cut to "/TM:1A2B" and returns
    ''' "1A2B". A missing head or a piece without a colon clears CmdValue and returns False.
    ''' </summary>
    Function Search_Cmd(ByVal CmdLine As String, ByVal CmdHead As String, ByRef CmdValue As String) As Boolean
        Dim iLineNo As Integer
        Dim StrA As String
        iLineNo = CmdLine.IndexOf(CmdHead)

        If iLineNo = -1 Then
            CmdValue = ""
            Return False
        End If

        StrA = CmdLine.Substring(iLineNo)
        ' The next switch is taken to start at " /"; when there is none, the rest of the line is
        ' kept.
        iLineNo = StrA.IndexOf(" /")

        If iLineNo <> -1 Then
            StrA = Mid(StrA, 1, iLineNo)
        Else

        End If

        ' Only the piece between the first and second colon is returned, so "/X:B:C" yields "B".
        Dim FST() As String = Split(StrA, ":")

        If FST.Length > 1 Then
            CmdValue = FST(1)
            Return True
        End If
        CmdValue = ""
        Return False
    End Function

    ''' <summary>
    ''' Variant that splits the whole line on "/" and searches each piece for the head without its
    ''' first character plus a colon. Example: "/SLPA /TM:1A2B /S:07" gives the pieces "", "SLPA ",
    ''' "TM:1A2B " and "S:07"; "/TM" finds "TM:" in the third and returns "1A2B " with its trailing
    ''' space, which the trim readers remove.
    ''' </summary>
    Function Search_CmdB(ByVal CmdLine As String, ByVal CmdHead As String, ByRef CmdValue As String) As Boolean
        'Ver 2
        Dim iLineNo As Integer
        Dim MyCmdHead As String
        Dim mArray() As String
        Dim FST() As String
        mArray = Split(CmdLine, "/")
        ' The first character of CmdHead is dropped without being checked, so callers pass heads
        ' with a one-character prefix such as "/".
        MyCmdHead = CmdHead.Substring(1) & ":"
        If mArray.Length > 0 Then
            For i As Integer = 0 To mArray.Length - 1
                iLineNo = mArray(i).IndexOf(MyCmdHead)
                If iLineNo <> -1 Then
                    ' The matched piece contains the searched colon, so FST always has at least
                    ' two entries here.
                    FST = Split(mArray(i), ":")
                    CmdValue = FST(1)
                    Return True
                End If
            Next
        Else
            CmdValue = ""
            Return False
        End If
        ' When no piece matches, CmdValue is left exactly as the caller passed it, which is why
        ' the Read_FTDI_EEPROM_* routines test the Boolean before using the value.
        Return False
    End Function

    ''' <summary>
    ''' Sends the file named by mcs_ID, or mcs_program as a second try, to the board through
    ''' DLL.XilinxPROM and resets the board, reporting progress in RTB. Failures set Result (15 for
    ''' a missing file or failed download, 3 when the device does not open) and success leaves
    ''' Result untouched, so callers preset it; early exits return the Int64 default 0 while lCurPos
    ''' still carries the caret position.
    ''' </summary>
    Function DN_mcs_A(ByVal mcs_VS As String, ByVal mcs_ID As String, ByVal mcs_program As String,
                      ByRef Result As Integer, ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef Description As String, ByRef Serial As String) As Int64
        Dim iResult As Integer
        Dim MyText As String, DispMcsA As String
        ' With Test_Xilinx_File set, the fixed file under SettingFile is sent and the displayed
        ' version becomes "vFFFFFFFF" instead of mcs_VS.
        If Test_Xilinx_File = False Then
            DispMcsA = mcs_VS
        Else
            DispMcsA = "vFFFFFFFF"
        End If

        MyText = "1) Download to SL Programmer" & vbNewLine & "a) Driver " & DispMcsA & ". . .(1min 20s)"
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)

        ' Refresh and DoEvents let the message paint before the download, which the message itself
        ' expects to take over a minute.
        RTB.Refresh()
        Application.DoEvents()

        ' Only mcs_ID is checked for existence; mcs_program is used only after the DLL rejects
        ' mcs_ID.
        If Not FileManage.FExists(ProgramDirectoryPath & "\" & mcs_ID) Then
            DisplayErrMessage(ShowMsgMode, "Xilinx files missed!", sFile_SYS, ErrLineNo)
            Result = 15
            Exit Function
        End If

        iResult = DLL.OpenDevice(Description, Serial, 2UI)

        If iResult = PASS Then

            If Test_Xilinx_File = False Then
                ' mcs_ID goes first; only a non-PASS result falls back to mcs_program, and both
                ' failing ends the step with Result 15.
                If DLL.XilinxPROM(mcs_ID, 1) <> PASS Then
                    If DLL.XilinxPROM(mcs_program, 1) = PASS Then
                        MyText = "Done !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Blue)
                    Else
                        MyText = "Failed !!"
                        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                        Result = 15
                        ' The device is closed on this failure; on the open failure further down
                        ' it never opened, so no close is made there.
                        DLL.CloseDevice()
                        Exit Function
                    End If
                Else
                    MyText = "Done !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Blue)
                End If
            Else
                If DLL.XilinxPROM("SettingFile\0xFFFFFFFF\SL.xsvf", 1) = PASS Then
                    MyText = "Done !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Blue)
                Else
                    MyText = "Failed !!"
                    lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                    Result = 15
                    DLL.CloseDevice()
                    Exit Function
                End If
            End If
        Else
            ShowErrA(iResult, MSG_ISPBoard, Err_ShowEn)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            Result = 3
            Exit Function
        End If

        RTB.Refresh()
        DLL.ResetXilinx(20, 1300)
        DLL.CloseDevice()

        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
    End Function

    ''' <summary>
    ''' Reads the programmer's 128-byte block, replaces byte 31 with UserID_A, writes the block back
    ''' and verifies it. Each pass saves the request to WriteFileName, builds both lock command
    ''' files, opens the board, runs DLL.hardware_settings_usb_02 (command 12 to read, 7 to write),
    ''' closes and reads ReadFileName. AutoResult names the failing step: 2 read command, 3 read
    ''' open or read status, 4 write command, 5 write open, 6 status after writing, 7 verify
    ''' mismatch.
    ''' </summary>
    Function Write_UserID(ByRef lCurPos As Int32, ByVal UserID_A As Byte, ByRef RTB As RichTextBox, ByRef BoardID As Board_USB_ID) As Int64
        Dim retInt As Int32
        Dim returnValue As Int32
        Dim iResult As Int32
        Dim MyText As String = ""
        Dim BufferTem_A() As Byte
        Dim ii As Int64
        Dim BufferA() As Byte, bLen As Int64
        ' MSG_ISPBoard is fixed here to the Rev2.0 name, one of the names PROG_PinLocation
        ' matches, so a later PROG_PinLocation call sets byte 98 to &HFF.
        MSG_ISPBoard = "DC6688SLP-USB Rev2.0"

        ' Reset to PASS first, since every exit below only writes failure codes.
        AutoResult = Pass

        RTB.Text = MyText
        MyText = "Reading. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)

        RTB.Refresh()
        Application.DoEvents()

        ' A zeroed 128-byte request; its file length becomes bLen, which the later steps use both
        ' as the status-byte index and as the size the verify compares.
        ReDim BufferA(127)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        ' Each lock command is saved right after it is built because both go through the one
        ' BufferLock array.
        CommandCalBufferLock_w(1)
        SaveFile(CommandFileName, ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(1)
        SaveFile(CommandFileName2, ProgramDirectoryPath, BufferLock)

        bLen = FileLen(WriteFileName)


        retInt = DLL.OpenDevice(BoardID.eDescription, BoardID.eSerial, 2UI)

        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(12, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = 2
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, MSG_ISPBoard, True)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = 3
            Exit Function
        End If

        DLL.CloseDevice()

        BufferTem_A = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        ' A nonzero byte at index bLen, right after the 128 data bytes, marks a failed read and
        ' stops with AutoResult 3.
        If BufferTem_A(ii) <> 0 Then
            AutoResult = 3
            Exit Function
        End If

        MyText = vbNewLine & "Writing Programmer User ID. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)


        RTB.Refresh()
        Application.DoEvents()

        ' Only byte 31 changes; the other bytes are written back exactly as they were read.
        BufferTem_A(31) = UserID_A 'change UserID

        ' Copies the first 128 bytes back into BufferA, leaving out the status byte at index 128,
        ' so the write request keeps the same 128-byte length.
        For ii = 0 To 127
            BufferA(ii) = BufferTem_A(ii)
        Next

        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)
        CommandCalBufferLock_w(1)
        SaveFile(CommandFileName, ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(1)
        SaveFile(CommandFileName2, ProgramDirectoryPath, BufferLock)

        bLen = FileLen(WriteFileName)

        retInt = DLL.OpenDevice(BoardID.eDescription, BoardID.eSerial, 2UI)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(7, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = 4
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, MSG_ISPBoard, True)
            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = 5
            Exit Function
        End If
        Threading.Thread.Sleep(1300)
        DLL.ResetXilinx(20, 1300)
        DLL.CloseDevice()

        BufferTem_A = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen
        If BufferTem_A(ii) <> 0 Then
            AutoResult = 6
            Exit Function
        End If

        ' DC_Verify compares the request file with what came back over bytes 0 to bLen - 1; bLen /
        ' 16 is 8 for the 128-byte block.
        iResult = DC_Verify(bLen / 16, WriteFileName, ReadFileName, 0, bLen - 1, 1)

        MyText = vbNewLine & "Verifying Programmer User ID. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)
        If iResult = PASS Then
            MyText = "Done !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Blue)
        Else
            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
        End If

        ' On success AutoResult stays PASS from the start of the function; a failure exits with 7
        ' and the Int64 default 0 as the return value.
        If iResult <> PASS Then
            AutoResult = 7
            Exit Function
        Else
            RTB.Refresh()
            Application.DoEvents()
            Return lCurPos
        End If

    End Function

    ''' <summary>
    ''' Appends k on a new line; the new caret position comes back only through the ByRef lCurPos.
    ''' </summary>
    Function Display_Count(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByVal k As Integer) As Int64
        Dim MyText As String

        MyText = vbNewLine & k
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)
    End Function

#Region "File Save"
    ''' <summary>
    ''' Writes TextA plus a line break to FileName as UTF-16 (Encoding.Unicode); Mode True appends
    ''' and False replaces the file, and DisplayErrMessage uses append mode for its ERRORn lines.
    ''' </summary>
    Sub SaveText(ByVal FileName As String, ByVal TextA As String, ByVal Mode As Boolean)
        Dim NewText As IO.StreamWriter
        NewText = New IO.StreamWriter(FileName, Mode, System.Text.Encoding.Unicode)

        With NewText
            .WriteLine(TextA)
            .Close()
        End With
        NewText = Nothing
    End Sub

    ''' <summary>
    ''' ASCII variant of SaveText that does nothing for an empty FileName; the ASCII encoder writes
    ''' any character outside ASCII as "?".
    ''' </summary>
    Sub SaveTextB(ByVal FileName As String, ByVal TextA As String, ByVal Mode As Boolean)
        Dim NewText As IO.StreamWriter
        If FileName = "" Then Exit Sub
        NewText = New IO.StreamWriter(FileName, Mode, System.Text.Encoding.ASCII)
        With NewText
            .WriteLine(TextA)
            .Close()
        End With
        NewText = Nothing
    End Sub
#End Region

#Region "Auto Function"
    ''' <summary>
    ''' Returns True only when FileName exists and its first line is exactly "Complete".
    ''' </summary>
    Function Check_Auto_Lastime_Status(ByVal FileName As String) As Boolean
        Dim sF(1) As String
        Dim sRXD As String = ""

        ' The current drive and directory are switched to the application folder first so a
        ' relative FileName resolves there; the change also stays in effect for later relative
        ' paths.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)

        If Not File.Exists(FileName) Then
            Return False

        Else
            sF = File.ReadAllLines(FileName)
            If sF(0) = "Complete" Then
                Return True
            Else
                Return False
            End If

        End If
    End Function
#End Region

#Region "Display Functions"
    ''' <summary>
    ''' Prepares the display for another attempt: clears RTB, AutolCurPos and the progress bar and
    ''' resets AutoResult to PASS; for Count above 0 it also writes "Error. Retry n times..." and a
    ''' blank line and shows the same label with " Running. . ." in TSL. Count 0 only clears.
    ''' </summary>
    Function Display_Retry(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef TSL As ToolStripStatusLabel, ByRef TSPB As ToolStripProgressBar, ByVal Count As Integer) As Int64
        Dim MyText As String

        AutoResult = Pass

        Dim Mylabel As String
        RTB.Clear()
        AutolCurPos = 0
        TSPB.Value = 0
        If Count <> 0 Then
            Mylabel = "Error. Retry " & Count & " times..."
            MyText = Mylabel & vbNewLine & vbNewLine
            RTB.Text = ""
            TSL.Text = Mylabel & " Running. . ."
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)

            ' The repeated DoEvents give pending paint messages a chance to run before the caller
            ' starts the next attempt.
            RTB.Refresh()
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
        End If
        Return lCurPos

    End Function
#End Region

#Region "Data packet"
    ''' <summary>
    ''' Writes the low three bytes of each size, little-endian, at BufferWholeBodyTx(9..11) for
    ''' EEPROM and (12..14) for Flash. Example: EEPROM 960 (&amp;H3C0) gives C0 03 00 and Flash 6144
    ''' (&amp;H1800) gives 00 18 00. Sizes above 16,777,215 lose their upper bytes.
    ''' </summary>
    Sub Data_Program_Size(ByVal EEPROM As Int64, ByVal Flash As Int64)

        Dim SizeByte() As Byte
        SizeByte = BitConverter.GetBytes(EEPROM)
        BufferWholeBodyTx(9) = SizeByte(0)
        BufferWholeBodyTx(10) = SizeByte(1)
        BufferWholeBodyTx(11) = SizeByte(2)

        SizeByte = BitConverter.GetBytes(Flash)
        BufferWholeBodyTx(12) = SizeByte(0)
        BufferWholeBodyTx(13) = SizeByte(1)
        BufferWholeBodyTx(14) = SizeByte(2)
    End Sub

    ''' <summary>
    ''' Same layout shifted by StrAddr, so the fields land at StrAddr + 9 and StrAddr + 12 of the
    ''' caller's buffer.
    ''' </summary>
    Sub Data_Program_Size(ByVal EEPROM As Int64, ByVal Flash As Int64,
                          ByRef BufferA() As Byte, ByVal StrAddr As Int32)

        Dim SizeByte() As Byte
        SizeByte = BitConverter.GetBytes(EEPROM)
        BufferA(StrAddr + 9) = SizeByte(0)
        BufferA(StrAddr + 9 + 1) = SizeByte(1)
        BufferA(StrAddr + 9 + 2) = SizeByte(2)

        SizeByte = BitConverter.GetBytes(Flash)
        BufferA(StrAddr + 12) = SizeByte(0)
        BufferA(StrAddr + 12 + 1) = SizeByte(1)
        BufferA(StrAddr + 12 + 2) = SizeByte(2)
    End Sub
#End Region

#Region "Read FTDI_EEPROM"
    ''' <summary>
    ''' On a good Status, it reads the /TM value from the EEPROM text into Trim_Txt with quotes
    ''' removed; sTrimV comes back without its surrounding spaces. A missing or empty value sets
    ''' PASS31_No_Trim_value. When iOption is set, "FFFF" is treated the same way. A failed Status
    ''' sets iResult to 3.
    ''' </summary>
    Sub Read_FTDI_EEPROM_TRIM(ByVal Status As Int32, ByRef EEP_Area As String,
        ByRef sTrimV As String, ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef iResult As Int32, ByVal iOption As Boolean)
        Dim MyText As String
        Dim bRet As Boolean
        ''Trim Value 
        If Status = PASS Then
            ' Search_CmdB looks for "TM:" among the "/"-separated pieces of the EEPROM text; on a
            ' good value iResult keeps whatever the caller set.
            bRet = Search_CmdB(EEP_Area, "/TM", sTrimV)
            If bRet = True Then
                'Read Trim Value
                If sTrimV <> "" Then
                    ' Trimming comes before the quotes are removed, so ' "1A2B" ' becomes 1A2B,
                    ' but spaces inside the quotes stay in Trim_Txt.
                    sTrimV = sTrimV.Trim()
                    Trim_Txt = sTrimV.Replace(Chr(34), "")
                    If iOption = True Then 'Open Trimming Command request option = True
                        If Trim_Txt = "FFFF" Then
                            ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                            iResult = PASS31_No_Trim_value
                        Else
                        End If
                    End If
                Else
                    ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                    iResult = PASS31_No_Trim_value
                End If
            Else
                ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                iResult = PASS31_No_Trim_value
            End If
        Else
            ShowErrA(Status, MSG_ISPBoard, True)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            iResult = 3
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the overload above, but the cleaned value goes into Profile.eMVC.eTrim_Txt and
    ''' the FFFF check reads it there, so the global Trim_Txt is left alone. With a good Status,
    ''' iResult changes only for a missing, empty or (with iOption) FFFF value; a bad Status gets
    ''' ShowErrA, a red "Failed !!" and iResult 3.
    ''' </summary>
    Sub Read_FTDI_EEPROM_TRIM(ByVal Status As Int32, ByRef EEP_Area As String,
        ByRef sTrimV As String, ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef iResult As Int32, ByVal iOption As Boolean,
                              ByRef Profile As ProjectProfile)
        Dim MyText As String
        Dim bRet As Boolean
        ''Trim Value 
        If Status = PASS Then
            bRet = Search_CmdB(EEP_Area, "/TM", sTrimV)
            If bRet = True Then
                'Read Trim Value
                If sTrimV <> "" Then
                    sTrimV = sTrimV.Trim()
                    Profile.eMVC.eTrim_Txt = sTrimV.Replace(Chr(34), "")
                    If iOption = True Then 'Open Trimming Command request option = True
                        If Profile.eMVC.eTrim_Txt = "FFFF" Then
                            ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                            iResult = PASS31_No_Trim_value
                        Else
                        End If
                    End If
                Else
                    ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                    iResult = PASS31_No_Trim_value
                End If
            Else
                ShowErrB(Err31_FTDI_Eeprom_Not_found_Tr)
                iResult = PASS31_No_Trim_value
            End If
        Else
            ShowErrA(Status, MSG_ISPBoard, True)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            iResult = 3
        End If
    End Sub

    ''' <summary>
    ''' Pulls the "/S" switch out of the EEPROM text with Search_CmdB, which looks for "S:" in each
    ''' "/"-separated piece; a missing or empty value sets PASS62_No_USBsubID, and iResult is
    ''' otherwise left alone.
    ''' </summary>
    Sub Read_FTDI_EEPROM_USBSubID(ByRef EEP_Area As String, ByRef sUSBSubID As String, ByRef iResult As Int32)
        Dim bRet As Boolean

        bRet = Search_CmdB(EEP_Area, "/S", sUSBSubID)
        If bRet = True Then
            'Read USB Sub-ID
            If sUSBSubID <> "" Then
                ' Here the quotes are removed before trimming, the reverse of the trim readers, so
                ' spaces that were inside the quotes are dropped as well.
                sUSBSubID = sUSBSubID.Replace(Chr(34), "").Trim()
            Else
                iResult = PASS62_No_USBsubID
            End If
        Else
            iResult = PASS62_No_USBsubID
        End If
    End Sub

    ''' <summary>
    ''' Opens the board through DLL.OpenDevice_EDP2 with mode 94, passing a 128-character
    ''' space-filled string for the EEPROM text, then parses the USB sub-ID from that string into
    ''' the global USBSubID_Txt.
    ''' </summary>
    Sub GetUSBsubID(ByRef iResult As Integer)
        Dim SLB_retInt, SLB_FTDI_Pt1 As Int32

        Dim SLB_FTDI_EEProm_Pt1 As String = New String(" "c, 128)
        ''Get USB Sub-ID
        SLB_retInt = DLL.OpenDevice_EDP2(B_Description, B_Serial, 94UI, SLB_FTDI_EEProm_Pt1)
        If SLB_retInt = PASS Then
            ' The parser's status goes into the local SLB_FTDI_Pt1, so a missing sub-ID leaves
            ' iResult unchanged; only a failed open sets iResult to 3.
            Read_FTDI_EEPROM_USBSubID(SLB_FTDI_EEProm_Pt1, USBSubID_Txt, SLB_FTDI_Pt1)
        Else
            ' No CloseDevice on this path, as in the other open-failure exits of this module.
            iResult = 3
            Exit Sub
        End If

        DLL.CloseDevice()
        Threading.Thread.Sleep(10)
    End Sub

#End Region

    ''' <summary>
    ''' Mode 0 shows a message box and returns its reply. Mode 1 appends ERRORn="message" to sFile1,
    ''' but only if that file already exists; it returns 1 when that file is missing, else 0. Other
    ''' modes do nothing and return 0.
    ''' </summary>
    Function DisplayErrMessage(ByVal Mode As Integer, ByVal sMessage As String,
     Optional ByVal sFile1 As String = Nothing,
     Optional ByRef LineNo As Integer = 0,
     Optional ByVal Button As Integer = 0, Optional ByVal sTitle As String = Nothing) As Int64

        'Simple Application use Mode = 0, Partnum version use Mode 1
        Select Case Mode
            Case 0
                ' The MsgBox reply, the button the user picked, is returned widened to Int64.
                Return MsgBox(sMessage, Button, sTitle)

            Case 1

                If Not FileManage.FExists(sFile1) Then
                    Return 1 'error file not found
                End If
                ' Callers pass the global ErrLineNo ByRef, so it is raised before the write and
                ' the first error becomes ERROR1; AppendTxt2, AppendTxt3 and AppendTxt4 continue
                ' the same count.
                LineNo = LineNo + 1
                SaveText(sFile1, "ERROR" & CStr(LineNo) & "=""" & sMessage & """", True)

        End Select
    End Function

    ''' <summary>
    ''' Appends a result section to sFile2 (UTF-16, append): an ACTION line from UI_Mode(0), every
    ''' RTB line as TEXTBOXn, then either an ERRORn line for a failed ActionResult or per-device
    ''' values decoded from the binary result file sFile1. Returns 1 if sFile1 is missing (also
    ''' reported), 2 if sFile2 is missing, 3 for a failed action, 4 for a nonzero status byte, else
    ''' 0.
    ''' </summary>
    Function AppendTxt2(ByRef RTB As RichTextBox, ByVal sFile1 As String, ByVal sFile2 As String, ByVal ActionResult As Int32) As Int64
        Dim iLine As Integer
        Dim BufferA() As Byte
        Dim sDev1, sDev2, sDev3, sDev4 As String
        Dim ii, lFileSize As Int64
        Dim NewText As System.IO.StreamWriter

        If Not FileManage.FExists(sFile1) Then
            DisplayErrMessage(ShowMsgMode, "Result file 2 fail!", sFile_SYS, ErrLineNo)
            Return 1 'error file not found
        End If

        ' sFile2 must already exist; it is appended to and never created here.
        If Not FileManage.FExists(sFile2) Then
            Return 2
        End If

        'Create File.
        NewText = New IO.StreamWriter(sFile2, True, System.Text.Encoding.Unicode)
        With NewText

            .WriteLine("")
            ' Modes other than these four write no ACTION line but still get the TEXTBOX lines.
            If UI_Mode(0) = "/SLPA" Then
                .WriteLine("ACTION=""AUTO""")
            ElseIf UI_Mode(0) = "/SLPV" Then
                .WriteLine("ACTION=""VERIFY""")
            ElseIf UI_Mode(0) = "/SLPC" Then
                .WriteLine("ACTION=""CHECKSUM""")
            ElseIf UI_Mode(0) = "/SLDI" Then
                .WriteLine("ACTION=""Download Programmer ID""")
            End If
        End With


        With NewText

            .WriteLine("")
            ' RTB.Lines counts from 0 and is written out from TEXTBOX1.
            For iLine = 0 To RTB.Lines.Length() - 1
                .WriteLine("TEXTBOX" & CStr(iLine + 1) & "=""" & RTB.Lines(iLine) & """")
            Next
        End With

        ' A failed action stops here before sFile1 is read, so the ERROR line is the last entry of
        ' the section.
        If ActionResult <> PASS Then
            With NewText
                ErrLineNo = ErrLineNo + 1
                .WriteLine("ERROR" & CStr(ErrLineNo) & "=""Send Command to Programmer fail (Code:" & CStr(ActionResult) & ")""")
                .Close()
            End With
            Return 3
        End If

        lFileSize = FileLen(sFile1)
        ' ReadBinaryToBuffer is given 2 as its first argument here; as in the read helpers, the
        ' byte at index lFileSize, just past the file data, has to be 0.
        BufferA = ReadBinaryToBuffer(2, lFileSize, sFile1)
        ii = lFileSize
        If BufferA(ii) <> 0 Then
            With NewText
                ErrLineNo = ErrLineNo + 1
                .WriteLine("ERROR" & CStr(ErrLineNo) & "=""Result Data invalid""")
                .Close()
            End With
            Return 4
        End If

        With NewText
            'Read Byte 0 X0..X9 -> X0..X9
            If UI_Mode(0) = "/SLPA" Or UI_Mode(0) = "/SLPV" Then
                .WriteLine("")
                .WriteLine("; 0 = fail, 1 = success")

                For iLine = 1 To 10
                    .WriteLine("DEVICE" & CStr(iLine) & "=""" & CStr(BufferA((iLine - 1) * 3)) & """")
                Next
            ElseIf UI_Mode(0) = "/SLPC" Then
                .WriteLine("")
                For iLine = 1 To 10
                    ' Each device uses six bytes from 6*(n-1) for three little-endian 16-bit
                    ' words, and its trim word sits at 60 + 2*(n-1) with the high byte first, so
                    ' this mode needs at least 80 bytes. Adding 65536 before Hex and keeping the
                    ' right four digits zero-pads: low &H0A and high &H01 give &H1010A, shown as
                    ' "010A".
                    sDev1 = Right(Hex(BufferA((iLine - 1) * 6 + 1) * 256 + BufferA((iLine - 1) * 6) + 65536), 4)
                    sDev2 = Right(Hex(BufferA((iLine - 1) * 6 + 3) * 256 + BufferA((iLine - 1) * 6 + 2) + 65536), 4)
                    sDev3 = Right(Hex(BufferA((iLine - 1) * 6 + 5) * 256 + BufferA((iLine - 1) * 6 + 4) + 65536), 4)
                    sDev4 = Right(Hex(BufferA((iLine - 1) * 2 + 60) * 256 + BufferA((iLine - 1) * 2 + 1 + 60) + 65536), 4)

                    .WriteLine("MODEL_" & CStr(iLine) & "=""" & sDev1 & """")
                    .WriteLine("VERSION_" & CStr(iLine) & "=""" & sDev2 & """")
                    .WriteLine("CHECKSUM_" & CStr(iLine) & "=""" & sDev3 & """")
                    .WriteLine("TRIM_" & CStr(iLine) & "=""" & sDev4 & """")
                Next
            End If

            ' The writer is closed here and in the two error branches above; the missing-file
            ' returns happen before it is opened.
            .Close()

        End With

        Return 0

    End Function

    ''' <summary>
    ''' Appends an LCD Message section to sFile2: two 16-character lines taken from BufferA, or an
    ''' ERRORn line when ActionResult failed. sFile1 is only checked for existence, the text comes
    ''' from BufferA, which must hold at least 80 bytes, and the return codes 1, 2 and 3 mean the
    ''' same as in AppendTxt2.
    ''' </summary>
    Function AppendTxt3(ByVal sFile1 As String, ByVal sFile2 As String, ByVal ActionResult As Int32, ByRef BufferA() As Byte) As Int64

        Dim NewText As System.IO.StreamWriter
        Dim iLine As Integer
        Dim sLCD As String
        Dim iStartAddr, blockS As Int32

        If Not FileManage.FExists(sFile1) Then
            DisplayErrMessage(ShowMsgMode, "Result file 3 fail!", sFile_SYS, ErrLineNo)
            Return 1 'error file not found
        End If

        If Not FileManage.FExists(sFile2) Then
            Return 2
        End If

        'Create File.
        NewText = New IO.StreamWriter(sFile2, True, System.Text.Encoding.Unicode)

        If ActionResult <> PASS Then
            With NewText
                ErrLineNo = ErrLineNo + 1
                .WriteLine("ERROR" & CStr(ErrLineNo) & "=""Send Command to Programmer fail (Code:" & CStr(ActionResult) & ")""")
                .Close()
            End With
            Return 3
        End If

        'Buffer from position 48 onwards holds the two LCD lines
        iStartAddr = 32 + 16
        blockS = 16
        With NewText
            .WriteLine("")
            .WriteLine("ACTION=""LCD Message""")
            .WriteLine("")

            ' LCD1 comes from bytes 48 to 63 and LCD2 from 64 to 79; TrimEnd removes trailing
            ' whitespace padding before the value is quoted.
            For iLine = 0 To 1
                sLCD = CharArrayToString(BufferA, iStartAddr, blockS)

                .WriteLine("LCD" & CStr(iLine + 1) & "=""" & sLCD.TrimEnd & """")
                iStartAddr = iStartAddr + blockS
            Next
            .Close()
        End With
        Return 0

    End Function

    ''' <summary>
    ''' Appends a DOWNLOAD or AUTO v2 Read section to sFile2: the ACTION line from UI_Mode(0), the
    ''' RTB lines, then an ERRORn line on failure (return 3) or a result flag. Unlike AppendTxt2
    ''' there is no binary result file, and only sFile2 has to exist (else 2).
    ''' </summary>
    Function AppendTxt4(ByRef RTB As RichTextBox, ByVal sFile2 As String, ByVal ActionResult As Int32) As Int64
        Dim iLine As Integer
        Dim NewText As System.IO.StreamWriter

        If Not FileManage.FExists(sFile2) Then
            Return 2
        End If

        'Create File.
        NewText = New IO.StreamWriter(sFile2, True, System.Text.Encoding.Unicode)
        With NewText

            .WriteLine("")
            If UI_Mode(0) = "/SLPX" Then
                .WriteLine("ACTION=""DOWNLOAD""")
            ElseIf UI_Mode(0) = "/SLPA2R" Then
                .WriteLine("ACTION=""AUTO v2 Read""")
            End If
        End With

        With NewText
            .WriteLine("")
            For iLine = 0 To RTB.Lines.Length() - 1
                .WriteLine("TEXTBOX" & CStr(iLine + 1) & "=""" & RTB.Lines(iLine) & """")
            Next

        End With


        If ActionResult <> PASS Then
            With NewText
                ErrLineNo = ErrLineNo + 1
                .WriteLine("ERROR" & CStr(ErrLineNo) & "=""Send Command to Programmer fail (Code:" & CStr(ActionResult) & ")""")
                .Close()
            End With
            Return 3
        End If

        With NewText
            Select Case UI_Mode(0)
                Case "/SLPX"
                    .WriteLine("")
                    .WriteLine("; 0 = fail, 1 = success")
                    ' Only PASS reaches this block, since a failed ActionResult already returned 3
                    ' above, so the flag written here is "1".
                    If ActionResult <> PASS Then
                        .WriteLine("DN_RESULT=""0""")
                    Else
                        .WriteLine("DN_RESULT=""1""")
                    End If

                Case "/SLPA2R"
                    .WriteLine("")
                    .WriteLine("; 0 = fail, 1 = success")
                    If ActionResult <> PASS Then
                        .WriteLine("RESULT=""0""")
                    Else
                        .WriteLine("RESULT=""1""")
                    End If

            End Select

            .Close()
        End With
        Return 0

    End Function

    ''' <summary>
    ''' Reads the board's 128-byte block into BufferA using the command buffers held in Profile: it
    ''' saves a zeroed request, builds and saves the write and read lock commands, runs command 12
    ''' and reads ReadFileName back. Success leaves AutoResult untouched and returns lCurPos;
    ''' ordinary failures set Stop_Read_Err, an exception jumps to Err1 for PASS26_Fail_Read, and
    ''' such exits return the Int64 default 0.
    ''' </summary>
    Function Read_AT29LV_128byte(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef BufferA() As Byte,
                                 ByRef Profile As ProjectProfile) As Int64
        On Error GoTo Err1
        Dim retInt, returnValue As Int32
        Dim MyText As String = ""
        Dim bLen, ii As Int64

        ReDim BufferA(127)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        ' Both lock commands are saved from the same Profile.eFile.eBufferLock array, so each save
        ' has to follow its own CommandCalBufferB_* call.
        CommandCalBufferB_w(1, Profile)
        SaveFile(CommandFileName, ProgramDirectoryPath, Profile.eFile.eBufferLock)

        CommandCalBufferB_r(1, Profile)
        SaveFile(CommandFileName2, ProgramDirectoryPath, Profile.eFile.eBufferLock)
        bLen = FileLen(WriteFileName)

        ' The board is addressed through the global B_Description and B_Serial, not through a
        ' Profile field.
        retInt = DLL.OpenDevice(B_Description, B_Serial, 2UI)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(12, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = Stop_Read_Err
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, Profile.eMSG_ISPBoard, Err_ShowEn)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        DLL.CloseDevice()

        bLen = FileLen(ReadFileName)
        ' A wrong length only flags Stop_Read_Err; the buffer is still read and lCurPos still
        ' returned unless the status byte below is nonzero, so callers have to check AutoResult
        ' rather than the return value.
        If bLen <> 128 Then
            AutoResult = Stop_Read_Err
        End If
        ReDim Preserve BufferA(bLen)
        ' BufferA is replaced by the array ReadBinaryToBuffer returns, and the caller sees the new
        ' array because the parameter is ByRef.
        BufferA = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        ' The byte at index bLen, right after the data, must be 0; anything else counts as a
        ' failed read.
        If BufferA(ii) <> 0 Then
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        Return lCurPos
' On Error GoTo lands here for any runtime error above, and the function ends with the Int64
' default 0.
Err1:
        AutoResult = PASS26_Fail_Read

    End Function

    ''' <summary>
    ''' Same read as the Profile overload but with the global BufferLock and
    ''' CommandCalBufferLock_w/_r, and errors are reported with MSG_ISPBoard.
    ''' </summary>
    Function Read_AT29LV_128byte(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef BufferA() As Byte) As Int64
        On Error GoTo Err1
        Dim retInt, returnValue As Int32
        Dim MyText As String = ""
        Dim bLen, ii As Int64

        ReDim BufferA(127)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        ' As in Write_UserID, each lock command is saved right after it is built because both go
        ' through the one BufferLock array.
        CommandCalBufferLock_w(1)
        SaveFile(CommandFileName, ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(1)
        SaveFile(CommandFileName2, ProgramDirectoryPath, BufferLock)
        bLen = FileLen(WriteFileName)

        retInt = DLL.OpenDevice(B_Description, B_Serial, 2UI)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(12, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = Stop_Read_Err
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, MSG_ISPBoard, Err_ShowEn)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        DLL.CloseDevice()

        bLen = FileLen(ReadFileName)
        If bLen <> 128 Then
            AutoResult = Stop_Read_Err
        End If
        ReDim Preserve BufferA(bLen)
        BufferA = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        If BufferA(ii) <> 0 Then
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        Return lCurPos
Err1:
        AutoResult = PASS26_Fail_Read

    End Function

    ''' <summary>
    ''' Generalizes Read_AT29LV_128byte to iSize bytes: the zeroed request and the expected reply
    ''' length are both iSize, and the command buffers come from Profile.
    ''' </summary>
    Function Read_AT29LV_Anybyte(ByRef lCurPos As Int64, ByRef RTB As RichTextBox,
                                 ByRef BufferA() As Byte, ByVal iSize As Int32,
                                 ByRef Profile As ProjectProfile) As Int64

        On Error GoTo Err1
        Dim retInt, returnValue As Int32
        Dim MyText As String = ""
        Dim bLen, ii As Int64

        ' ReDim with upper bound iSize - 1 gives exactly iSize zero bytes, so the request file is
        ' iSize bytes long.
        ReDim BufferA(iSize - 1)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        CommandCalBufferB_w(1, Profile)
        SaveFile(CommandFileName, ProgramDirectoryPath, Profile.eFile.eBufferLock)

        CommandCalBufferB_r(1, Profile)
        SaveFile(CommandFileName2, ProgramDirectoryPath, Profile.eFile.eBufferLock)
        bLen = FileLen(WriteFileName)

        retInt = DLL.OpenDevice(B_Description, B_Serial, 2UI)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(12, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = Stop_Read_Err
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, Profile.eMSG_ISPBoard, Err_ShowEn)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        DLL.CloseDevice()

        bLen = FileLen(ReadFileName)
        ' The reply length is checked against iSize instead of 128; a mismatch flags Stop_Read_Err
        ' but reading continues.
        If bLen <> iSize Then
            AutoResult = Stop_Read_Err
        End If
        ReDim Preserve BufferA(bLen)
        BufferA = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        If BufferA(ii) <> 0 Then
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        Return lCurPos
Err1:
        AutoResult = PASS26_Fail_Read

    End Function

    ''' <summary>
    ''' Global-buffer version of the iSize read; AnySLP_ReadSetting calls it with
    ''' ControllerInfoByte, 512.
    ''' </summary>
    Function Read_AT29LV_Anybyte(ByRef lCurPos As Int64, ByRef RTB As RichTextBox,
                              ByRef BufferA() As Byte, ByVal iSize As Int32) As Int64

        On Error GoTo Err1
        Dim retInt, returnValue As Int32
        Dim MyText As String = ""
        Dim bLen, ii As Int64

        ReDim BufferA(iSize - 1)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        CommandCalBufferLock_w(1)
        SaveFile(CommandFileName, ProgramDirectoryPath, BufferLock)

        CommandCalBufferLock_r(1)
        SaveFile(CommandFileName2, ProgramDirectoryPath, BufferLock)
        bLen = FileLen(WriteFileName)

        retInt = DLL.OpenDevice(B_Description, B_Serial, 2UI)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(12, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = Stop_Read_Err
                DLL.CloseDevice()
                Exit Function
            End If
        Else
            ShowErrA(retInt, MSG_ISPBoard, Err_ShowEn)

            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        DLL.CloseDevice()

        bLen = FileLen(ReadFileName)
        If bLen <> iSize Then
            AutoResult = Stop_Read_Err
        End If
        ReDim Preserve BufferA(bLen)
        BufferA = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        If BufferA(ii) <> 0 Then
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        Return lCurPos
Err1:
        AutoResult = PASS26_Fail_Read

    End Function

    ''' <summary>
    ''' Reads iSize bytes with command &amp;HE in the mode the Slave Mode notes mark: only the read
    ''' command file is built, and the board is opened with DLL.OpenDevice5 mode 11 and closed with
    ''' CloseDevice3. It writes "Reading. . ." first; failures set Stop_Read_Err and exceptions
    ''' PASS29_Fail_Read.
    ''' </summary>
    Function Auto2_Read_CmdA(ByRef lCurPos As Int64, ByRef RTB As RichTextBox, ByRef BufferA() As Byte, ByVal iSize As Int32) As Int64 'For DC6688 FLE

        On Error GoTo Err1
        Dim retInt, returnValue As Int32
        Dim MyText As String = ""
        Dim bLen, ii As Int64

        MyText = vbNewLine & vbNewLine & "Reading. . ."
        lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Black)
        RTB.ScrollToCaret()

        Application.DoEvents()

        ReDim BufferA(iSize - 1)
        SaveFile(WriteFileName, ProgramDirectoryPath, BufferA)

        ' Only CommandFileName2 is rewritten here; whatever CommandFileName already holds is left
        ' as it is.
        CommandCalBufferLock_r(&HE) 'Slave Mode
        SaveFile(CommandFileName2, ProgramDirectoryPath, BufferLock)

        bLen = FileLen(WriteFileName)

        ' Every path that opened the device closes it with CloseDevice3, the pairing OpenDevice5
        ' uses throughout this module.
        retInt = DLL.OpenDevice5(B_Description, B_Serial, 11)
        If retInt = PASS Then
            returnValue = DLL.hardware_settings_usb_02(&HE, "", 0, 0, WriteFileName, ReadFileName, 0)
            If returnValue <> PASS Then
                MyText = "Failed !!"
                lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
                RTB.Refresh()
                AutoResult = Stop_Read_Err
                DLL.CloseDevice3() 'Slave Mode
                Exit Function
            End If
        Else
            ShowErrA(retInt, MSG_ISPBoard, Err_ShowEn)
            MyText = "Failed !!"
            lCurPos = InsertTextInRTB(RTB, lCurPos, MyText, Color.Red)
            RTB.Refresh()
            AutoResult = Stop_Read_Err
            Exit Function
        End If
        DLL.CloseDevice3() 'Slave Mode

        bLen = FileLen(ReadFileName)
        If bLen <> iSize Then
            AutoResult = Stop_Read_Err
        End If
        ReDim Preserve BufferA(bLen)
        BufferA = ReadBinaryToBuffer(FillNotUsedByteProgramOld, bLen, ReadFileName)

        ii = bLen

        If BufferA(ii) <> 0 Then
            AutoResult = Stop_Read_Err
            Exit Function
        End If

        ' Putting SelectionStart at lCurPos, the position InsertTextInRTB returned, leaves the
        ' caret after the inserted text before the repaint.
        RTB.SelectionStart = lCurPos
        RTB.Refresh()
        Application.DoEvents()
        Return lCurPos
Err1:
        AutoResult = PASS29_Fail_Read

    End Function

    ''' <summary>
    ''' Sets BufferWholeBodyTx(98) to &amp;HFF for the three named board revisions in MSG_ISPBoard
    ''' and to 0 for any other name; the match is on the exact text, so MSG_ISPBoard has to be set
    ''' first.
    ''' </summary>
    Sub PROG_PinLocation()
        Select Case MSG_ISPBoard
            Case "DC6688SLP-USB Rev2.0", "DC6688SLP-USB Rev3.0", "DC6688SLP-USB Rev3.1"
                BufferWholeBodyTx(98) = &HFF
            Case Else
                BufferWholeBodyTx(98) = &H0
        End Select
    End Sub

    ''' <summary>
    ''' Same flag written at StrAddr + 98 of the caller's buffer.
    ''' </summary>
    Sub PROG_PinLocation(ByRef BufferA() As Byte, ByVal StrAddr As Int32)
        Select Case MSG_ISPBoard
            Case "DC6688SLP-USB Rev2.0", "DC6688SLP-USB Rev3.0", "DC6688SLP-USB Rev3.1"
                BufferA(StrAddr + 98) = &HFF
            Case Else
                BufferA(StrAddr + 98) = &H0
        End Select
    End Sub

    ''' <summary>
    ''' Copies SLPX_Tot_Dev into Tot_Dev unless it equals Nothing; for a String that includes the
    ''' empty string and for a number it includes zero, so those values leave Tot_Dev unchanged.
    ''' </summary>
    Sub SLPX_RstDeviceNo()
        If SLPX_Tot_Dev = Nothing Then
            Exit Sub
        End If
        Tot_Dev = SLPX_Tot_Dev

    End Sub

    ''' <summary>
    ''' Applies the SLPX_Trim setting to two radio buttons: "0" checks RadioB, any other set value
    ''' checks RadioA, and Trim_Method becomes "True" or "False" from RadioA.Checked. When SLPX_Trim
    ''' equals Nothing the radios are left alone and Trim_Method takes DCX_Trim_Method if that is
    ''' set.
    ''' </summary>
    Sub SLPX_RstTrimmingOption(ByRef RadioA As RadioButton, ByRef RadioB As RadioButton)
        If SLPX_Trim = Nothing Then
            If DCX_Trim_Method = Nothing Then

            Else
                Trim_Method = DCX_Trim_Method
            End If
            ' This early exit skips the assignment at the end, so an unset SLPX_Trim never copies
            ' the radio state into Trim_Method.
            Exit Sub
        ElseIf SLPX_Trim = "0" Then
            RadioA.Checked = False
            RadioB.Checked = True
        Else
            RadioA.Checked = True
            RadioB.Checked = False
        End If
        Trim_Method = CStr(RadioA.Checked)
    End Sub

    ''' <summary>
    ''' Returns True when the first line of FileName equals the SLP name (third column) of a
    ''' Chip_Board.BD_ID2 row, scanning until an empty description. BoardID is overwritten with each
    ''' row tried, so after a False scan it holds the last non-empty row rather than its earlier
    ''' contents.
    ''' </summary>
    Function Get_Programmer_Version(ByVal FileName As String, ByRef BoardID As Board_USB_ID) As Boolean
        Dim sF(1) As String
        Dim sRXD As String = ""

        ' Like Check_Auto_Lastime_Status, it switches the current drive and directory to the
        ' application folder so a relative FileName resolves there.
        ChDrive(My.Application.Info.DirectoryPath)
        ChDir(My.Application.Info.DirectoryPath)
        If Not File.Exists(FileName) Then
            Return False
        Else
            sF = File.ReadAllLines(FileName)
            Dim i As Integer = 0
            Do While Chip_Board.BD_ID2(i)(0) <> ""
                BoardID.eDescription = Chip_Board.BD_ID2(i)(0)
                BoardID.eSerial = Chip_Board.BD_ID2(i)(1)
                BoardID.eSLP = Chip_Board.BD_ID2(i)(2)
                If sF(0) = BoardID.eSLP Then Return True
                i += 1
            Loop
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the 512-byte block with Read_AT29LV_Anybyte, checks two marker bytes and decodes a
    ''' project number and a time field into three text lines that Security.EncryptFile2 writes to
    ''' debug_pms.txt in the program directory. AutoResult becomes 60 when the markers do not match,
    ''' 61 when the project number is below 1 (the file is still written), and 1 on any exception;
    ''' lCurPos is returned in every case.
    ''' </summary>
    Function AnySLP_ReadSetting(ByRef lCurPos As Int64, ByRef RTB As RichTextBox) As Int64
        ' SL Programmer read setting
        Try
            Dim BufferB() As Byte
            ' Read_AT29LV_Anybyte re-dimensions BufferB through its ByRef parameter, so the size
            ' given here does not limit the read.
            ReDim BufferB(1)
            Read_AT29LV_Anybyte(lCurPos, RTB, BufferB, ControllerInfoByte)
            ' Read_AT29LV_Anybyte writes AutoResult only when it fails, so this test passes only
            ' if AutoResult already held PASS before the call.
            If AutoResult = PASS Then
                'ModeDef was moved from the original 6th character to 30th character
                If BufferB(1 * 32 - 3) = &H55 And BufferB(4 * 32 - 1) = &HAA Then
                    Dim SubStr(2) As String
                    Dim Tem4(3) As Byte, Err1 As Int32
                    ' Bytes 106 to 109 are stored high byte first and loaded into Tem4 in reverse
                    ' for the little-endian BitConverter.ToInt32. Example: 00 00 01 2C gives Tem4
                    ' = {2C, 01, 00, 00} and the number 300.
                    Tem4(3) = BufferB(3 * 32 + 16 - 6)
                    Tem4(2) = BufferB(3 * 32 + 16 - 5)
                    Tem4(1) = BufferB(3 * 32 + 16 - 4)
                    Tem4(0) = BufferB(3 * 32 + 16 - 3)
                    Err1 = BitConverter.ToInt32(Tem4, 0)
                    If Err1 < 1 Then
                        AutoResult = 61
                    End If
                    SubStr(0) = "PROJECT_ID=" & Err1

                    ' Bytes 132 to 135 are reversed into Tem4 as well, so Bytes_To_String2 emits
                    ' them from byte 135 down to byte 132. Example: 0A 05 1F 20 becomes "201F5A",
                    ' since single-digit bytes lose their leading zero.
                    Tem4(3) = BufferB(4 * 32 + 8 - 4)
                    Tem4(2) = BufferB(4 * 32 + 8 - 3)
                    Tem4(1) = BufferB(4 * 32 + 8 - 2)
                    Tem4(0) = BufferB(4 * 32 + 8 - 1)
                    SubStr(1) = "PROG_TIME=" & Bytes_To_String2(Tem4)

                    SubStr(2) = "[END]"

                    ' The three lines, with "[END]" last, are handed to Security.EncryptFile2 as
                    ' one array along with the target path.
                    Security.EncryptFile2(SubStr, ProgramDirectoryPath & "\debug_pms.txt", "ENCRYPTION_KEY_PLACEHOLDER")
                Else
                    AutoResult = 60 'Reserved
                End If
            End If
        Catch ex As Exception
            ' Any exception in the read, the decoding or EncryptFile2 sets AutoResult to 1, and
            ' lCurPos is still returned below.
            AutoResult = 1
        End Try
        Return lCurPos

    End Function

    ''' <summary>
    ''' Concatenates the hex digits of each byte without padding, so {&amp;H0A, &amp;HFF} gives
    ''' "AFF" and the length of the result varies with the byte values.
    ''' </summary>
    Function Bytes_To_String2(ByVal bytes_Input() As Byte) As String
        Dim hexString As New StringBuilder(bytes_Input.Length * 2)
        For Each b As Byte In bytes_Input
            hexString.Append(Hex(b))
        Next
        Return hexString.ToString
    End Function

    ''' <summary>
    ''' Returns 0 when the family, device and part number name one of the parts listed here and 64
    ''' otherwise, including for an unknown family or device. Example: DC6388 / DC6388FD /
    ''' DC6388FD32A4 gives 0, while the same device with an unlisted part gives 64.
    ''' </summary>
    Function Chk_Part_No_Exist(ByVal sFamily As String, ByVal sDevice As String, ByVal sPartNo As String) As Integer
        Dim iBuff As Integer = 64
        Select Case sFamily
            Case "DC6288"
                Select Case sDevice
                    Case "DC6288FO"
                        Select Case sPartNo
                            Case "DC6288FO32(TC_12)"
                                iBuff = 0
                        End Select
                    Case "DC6288FT"
                        Select Case sPartNo
                            Case "DC6288FT32", "DC6288FT16", "DC6288FT8"
                                iBuff = 0
                        End Select
                End Select
            Case "DC6388"
                Select Case sDevice
                    Case "DC6388F30"
                        Select Case sPartNo
                            Case "DC6388F30A"
                                iBuff = 0
                        End Select
                    Case "DC6388FL32"
                        Select Case sPartNo
                            Case "DC6388FL32A"
                                iBuff = 0
                        End Select
                    Case "DC6388FD"
                        Select Case sPartNo
                            Case "DC6388FD96D4(TC_10)", "DC6388FD96A4(TC_10)", "DC6388FD32D4", "DC6388FD32A4", "DC6388FD16D4", "DC6388FD16T4/A4", "DC6388FD8T4/A4"
                                iBuff = 0
                        End Select
                End Select
            Case "DC6688"
                Select Case sDevice
                    Case "DC6688BT"
                        Select Case sPartNo
                            Case "DC6688BT96UZ", "DC6688BT32UL"
                                iBuff = 0
                        End Select
                    Case "DC6688F2SPN"
                        Select Case sPartNo
                            Case "DC6688F2SPN(ES_AE)", "DC6688F2SPN/K"
                                iBuff = 0
                        End Select
                    Case "DC6688F2STR"
                        Select Case sPartNo
                            Case "DC6688F2STR/TK"
                                iBuff = 0
                        End Select
                    Case "DC6688F2SEN"
                        Select Case sPartNo
                            Case "DC6688F2SENP"
                                iBuff = 0
                        End Select
                    Case "DC6688FLP"
                        Select Case sPartNo
                            Case "DC6688FL96P(TC_A4)"
                                iBuff = 0
                        End Select
                    Case "DC6688F2SER"
                        Select Case sPartNo
                            Case "DC6688F2SER/ERD"
                                iBuff = 0
                        End Select
                    Case "DC6688F2T"
                        Select Case sPartNo
                            Case "DC6688F2TX"
                                iBuff = 0
                        End Select
                    Case "DC6688FST"
                        Select Case sPartNo
                            Case "DC6688F30ST/STT/STE", "DC6688F16ETK/TV", "DC6688F16ST/STT", "DC6688F4STY"
                                iBuff = 0
                        End Select
                    Case "DC6688FSE"
                        Select Case sPartNo
                            Case "DC6688F62SE/SER/SEE", "DC6688F30SE/SET/SEE", "DC6688F16SEEE", "DC6688F16SE/SET", "DC6688F8SE/SET", "DC6688F4SE/SET"
                                iBuff = 0
                        End Select
                    Case "DC6688F05S"
                        Select Case sPartNo
                            Case "DC6688F05S/SN/SP"
                                iBuff = 0
                        End Select
                    Case "DC6688F2SCN"
                        Select Case sPartNo
                            Case "DC6688F2SCN/F2SCNP"
                                iBuff = 0
                        End Select
                    Case "DC6688FLT"
                        Select Case sPartNo
                            Case "DC6688FL96TH4", "DC6688FL96TE/TET", "DC6688FL64TE/TET", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH6(ES_B6)", "DC6688FL32TT", "DC6688FL32TH", "DC6688FL32TC", "DC6688FL16TK/TV", "DC6688FL16TT"
                                iBuff = 0
                        End Select
                    Case "DC6688FLE"
                        Select Case sPartNo
                            Case "DC6688FL96E/ET", "DC6688FL64E/ET/EE/EET", "DC6688FL32E/ET", "DC6688FL16E/ET"
                                iBuff = 0
                        End Select
                    Case "DC6688FLB"
                        Select Case sPartNo
                            Case "DC6688FL32B", "DC6688FL16B/FL16BT"
                                iBuff = 0
                        End Select
                    Case "DC6688FLX"
                        Select Case sPartNo
                            Case "DC6688FL64X/XE", "DC6688FL48X"
                                iBuff = 0
                        End Select
                    Case "DC6688FSB"
                        Select Case sPartNo
                            Case "DC6688F30SB/SBT/SBE", "DC6688F24SB/SBT", "DC6688F16SB/SBT", "DC6688F8SB/SBT", "DC6688F4SB/SBT", "DC6688F2SB/SBT"
                                iBuff = 0
                        End Select
                    Case "DC6688FSX"
                        Select Case sPartNo
                            Case "DC6688F62SX/SXR/SXE"
                                iBuff = 0
                        End Select
                End Select
        End Select
        Chk_Part_No_Exist = iBuff

    End Function

    ''' <summary>
    ''' Fills the shared MB_* fields that NewMsgBox shows (title, message, link text and address)
    ''' and then opens NewMsgBox modally, so the caller waits until the dialog is closed.
    ''' </summary>
    Sub NewMsgBoxA()
        'USB ID Failed
        MB_sTitle = "Checking Config..."
        MB_sMessageK = "Existing software SLP version do not support new parts in this production file!" & vbNewLine & "Please download Evririx latest software SLP"
        MB_Linklabel1_sMessage = "Click here to open the download website"
        MB_Linklabel1_sAddress = "https://downloads.example/TechDoc/RedirectLink/SLP.htm"
        NewMsgBox.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same as NewMsgBoxA with the emulator-driver message; the link address is built from Device
    ''' plus "-emt.htm" only when Device is non-empty, otherwise MB_Linklabel1_sAddress keeps what
    ''' an earlier call left there.
    ''' </summary>
    Sub NewMsgBoxB(ByVal Device As String, ByVal PartFamily As String, ByVal Dev As String)
        Dim Tail As String = "-emt"
        MB_sTitle = "Checking Config..."
        MB_sMessageK = "Existing emulator driver version do not support new parts in this project!" & vbNewLine & "Please download Evririx latest emulator driver" & vbNewLine & "Download Stopped!"
        MB_Linklabel1_sMessage = "Click here to open the download website"
        If Device <> "" Then MB_Linklabel1_sAddress = "https://downloads.example/TechDoc/RedirectLink/" & Device & Tail & ".htm"
        NewMsgBox.ShowDialog()
    End Sub

#Region "Auto Load Setting"
    ''' <summary>
    ''' Reads Family, Device and Part No from the project file, in that order, into
    ''' DcmSelectWhichFamily, DcmSelectWhichDevice and DcmSelectWhichPartNo2 through
    ''' ProjectSetting.SearchText2. The first missing key stops the lookups and leaves the later
    ''' fields as they were; the result is 65 when all three are found and 66 otherwise.
    ''' </summary>
    Function LoadP2_Setting3(ByVal FileName As String) As Integer
        Dim retInt As Integer = 0
        Dim sF(1) As String
        Dim LineNo As Integer
        Dim SearchText As String = ""
        ' File.ReadAllLines raises an exception for a missing FileName, and that exception goes to
        ' the caller.
        sF = File.ReadAllLines(FileName)

        If ProjectSetting.SearchText2(sF, "Family:", DcmSelectWhichFamily, LineNo) = False Then
            retInt = 1
        Else
            If ProjectSetting.SearchText2(sF, "Device:", DcmSelectWhichDevice, LineNo) = False Then
                retInt = 1
            Else
                If ProjectSetting.SearchText2(sF, "Part No:", DcmSelectWhichPartNo2, LineNo) = False Then
                    retInt = 1
                Else
                End If
            End If
        End If
        Return 65 + retInt
    End Function

#End Region

End Module
