' Holds the program-wide state shared by the programmer application: the current device selection,
' action codes, file and buffer globals, display texts, command-line switches, error codes and
' temporary file names. It also supplies helpers that load a .bin, .tmp or Intel HEX file into a
' byte buffer, compare files byte by byte, write a buffer to disk and turn hex digits into
' numbers. ReadBinaryToBuffer pre-fills the buffer with a repeating pattern and then overlays the
' file contents. It reports its outcome in the buffer's last byte instead of a return code. It
' relies on OneByteValue and StrToNumber to decode each record. SetDirectoryPath and SaveFile
' change the process's current drive and directory, which stays changed for every later call that
' uses relative paths.
Partial Module Public1

    Public Trash As Int16

    Public SelectWhichFamily As String
    Public SelectWhichDevice As String
    Public SelectWhichPartNo2 As String
    Public SelectFlashSize As String
    Public SelectWhichFrequency As Single

    '===============================================================
    ' Display Value
    '===============================================================
    Public Const AutoFn As Int16 = 1
    ''' <summary>
    ''' Codes 1 to 14 form one contiguous range of action values, each distinct, so a single Int16
    ''' identifies one action.
    ''' </summary>
    Public Const EraseFn As Int16 = 2
    Public Const InfoFn As Int16 = 3
    Public Const LockFn As Int16 = 4
    Public Const VerifyFn As Int16 = 5
    Public Const CustomerFn As Int16 = 6
    Public Const USB_DownloadFn As Int16 = 7
    Public Const USB_UploadIC_Fn As Int16 = 8
    Public Const USB_ChecksumFn As Int16 = 9
    Public Const USB_AutoFn As Int16 = 10
    Public Const USB_VerifyFn As Int16 = 11
    Public Const USB_UploadAT_Fn As Int16 = 12
    Public Const USB_AutoFn2 As Int16 = 13
    Public Const USB_AutoFn2_Rd As Int16 = 14
    ' For New Board, New action reindexing
    Public Const USB2_AutoFn As Int16 = 21
    Public Const USB2_EraseFn As Int16 = 22
    Public Const USB2_InfoFn As Int16 = 23
    Public Const USB2_LockFn As Int16 = 24
    Public Const USB2_VerifyFn As Int16 = 25
    Public Const USB2_CustomerFn As Int16 = 26
    Public Const USB2_ConfigFn As Int16 = 27
    Public Const USB2_PwrOffFn As Int16 = 28
    Public Const USB2_SelectProgCh As Int16 = 29
    Public Const USB2_DoTrimming As Int16 = 30
    Public Const USB2_SetVoltage As Int16 = 31
    Public Const USB2_SetBUSY As Int16 = 32
    Public Const USB2_SlaveAutoFn As Int16 = 33
    Public Const USB2_SlaveVerifyFn As Int16 = 34
    Public Const USB2_SlaveI2Cwr As Int16 = 35
    Public Const USB2_SlaveI2Crd As Int16 = 36

    Public Const cTxCmdLen_EDP30 As Integer = 8 '=16bit

    Public SIGNATURE As Byte ' Device Signature Byte
    'Type of Main Operation Fail
    Public MSGBuffer As String
    Public ProgSize As Integer ' Size of Buffer Program
    Public DataSize As Integer ' Size of Buffer Data

    '===SEL variable indicating which LPT used by PC
    Public SelectWhichLPT As Byte
    ''' <summary>
    ''' LPT1 to LPT3 are 0 to 2, matching the three slots of LPTAddr(2) declared below; NOLPT is 3,
    ''' which lies outside that array and so can be used as an index into it only after checking.
    ''' </summary>
    Public Const LPT1 As Int16 = 0
    Public Const LPT2 As Int16 = 1
    Public Const LPT3 As Int16 = 2
    Public Const NOLPT As Int16 = 3
    Public EditorSelectedFileName As String

    ' File Name Program & File Name Data
    Public SelectedFileNameProject As String
    Public SelectedFileNameProgram As String
    Public SelectedFileNameData As String
    Public SelectedFileNameCustom As String
    Public FileDirectoryPath As String
    ' Flag to update FileNameProgram and FileNameData from txtfile
    ' Flag to update FileNameProgram and FileNameData from SPFC
    Public UpdateFileNameProgram As Boolean
    Public UpdateFileNameData As Boolean
    Public EditorUpdateFileName As Boolean
    '-----

    Public Const HexFilterMsg As String = "Intel hex file (*.hex)|*.hex"
    Public Const BinFilterMsg As String = "Binary File (*.bin)|*.bin"
    Public Const NoFilterMsg As String = "All files (*.*)|*.*"
    Public Const HexBinFilterMsg As String = "Intel hex file (*.hex)|*.hex|Binary File (*.bin)|*.bin"
    Public Const HexBinFilterMsg2 As String = "Binary File (*.bin)|*.bin|Intel hex file (*.hex)|*.hex"
    Public Const DcmpFilterMsg As String = "Production file (*.dcmp)|*.dcmp"
    Public Const DcmpDcxFilterMsg As String = "Production file (*.dcmp)|*.dcmp|Project File (*.dcx)|*.dcx"
    Public Const DcxFilterMsg As String = "Project File (*.dcx)|*.dcx"

    Public ProgramDirectoryPath As String
    Public DDP As String
    Public BinHexFileDirectoryPath As String
    Public MeSW_Ver As String
    Public FillNotUsedByteProgramOld As Integer
    Public FillNotUsedByteDataOld As Integer

    '-----for Lock
    Public SelectProgramLock As String
    Public SelectDataLock As String

    Public Const SettingLPTAddress As String = "LPT Port Address:"

    ' Change to use File Buffer
    Public LastBufferProgramIndex As Long
    Public LastBufferDataIndex As Long

    Public LastBufferLockIndex As Long
    Public LastBufferWholeBodyTxIndex As Long
    Public LastBufferTrimProgramIndex As Long
    ''' <summary>
    ''' Sixteen bytes per unit is the same multiplier CalBufferSize applies for option 2, so a size
    ''' in units times UnitSize equals the byte count that function returns.
    ''' </summary>
    Public Const UnitSize As Integer = 16
    Public BufferProgram() As Byte
    Public BufferData() As Byte
    Public BufferLock() As Byte
    Public BufferCustInfo() As Byte
    Public BufferWholeBodyTx() As Byte
    Public BufferTrimProgram() As Byte
    Public LastBufferControllerProgramIndex As Long
    Public LastBufferControllerDataIndex As Long
    Public LastBufferControllerWholeBodyTxIndex As Long
    Public LastBufferControllerCommandIndex As Long
    Public BufferControllerProgram() As Byte
    Public BufferControllerData() As Byte
    Public BufferControllerWholeBodyTx() As Byte
    Public BufferControllerCommand() As Byte

    '--- use for SLPV.exe
    Public CustModel As Long
    Public CustVersion As Long
    Public FacTrim As Long
    ''' <summary>
    ''' With one As clause at the end of a VB.NET declaration list, all four variables are String,
    ''' not only the last.
    ''' </summary>
    Public Model_Txt, Version_Txt, CheckSum_Txt, Trim_Txt As String
    Public USBSubID_Txt As String

    ' Data & Program
    Public Const DataAndProgram As Integer = 0
    Public Const JustData As Integer = 1
    Public Const DownloadProcess1 As String = ","
    Public Const DownloadProcess2 As String = ". . ."
    ''' <summary>
    ''' These are display texts only; DownloadProcess3 and DownloadProcess6 carry the same text, as
    ''' do DownloadProcess21 and DownloadProcess48, so a text alone cannot tell those steps apart.
    ''' </summary>
    Public Const DownloadProcess3 As String = "Erasing"
    Public Const DownloadProcess4 As String = "Programming"
    Public Const DownloadProcess5 As String = "Verifying"
    Public Const DownloadProcess6 As String = "Erasing"
    Public Const DownloadProcess7 As String = "Locking"
    Public Const DownloadProcess8 As String = "Done !!"
    Public Const DownloadProcess9 As String = "Failed !!"
    Public Const DownloadProcess10 As String = "Unclassified !!"

    Public Const DownloadProcess11 As String = "Checking Program Flash Memory Lock Status"
    Public Const DownloadProcess12 As String = "No Readback Access"
    Public Const DownloadProcess13 As String = "Normal Access"
    Public Const DownloadProcess14 As String = "Unclassified"
    Public Const DownloadProcess15 As String = "Check Sum for Program Flash Memory: "
    Public Const DownloadProcess16 As String = "Checking Data Flash Memory Lock Status"
    Public Const DownloadProcess17 As String = "Verifying Program Flash Memory"
    Public Const DownloadProcess18 As String = "Verifying Data Flash Memory"
    Public Const DownloadProcess19 As String = "Check Sum for Data Flash Memory: "
    Public Const DownloadProcess20 As String = "Verifying Customer Info"
    Public Const DownloadProcess21 As String = "Reading"

    Public Const DownloadProcess22 As String = "1) Download to SL Programmer"
    Public Const DownloadProcess23 As String = "2) Programming IC"
    Public Const DownloadProcess24 As String = "2) Verifying IC"
    Public Const DownloadProcess25 As String = "Checking Whole Flash Memory Lock Status"
    Public Const DownloadProcess26 As String = "a) Driver "
    Public Const DownloadProcess27 As String = "b) Image File"
    Public Const DownloadProcess28 As String = "(1min 20s)"

    Public Const DownloadProcess29 As String = "(25seconds)"
    Public Const DownloadProcess30 As String = "2) Get Customer Information"
    Public Const DownloadProcess31 As String = "Retrieving"
    Public Const DownloadProcess32 As String = "Verifying Image File"
    Public Const DownloadProcess33 As String = "Writing Programmer User ID"
    Public Const DownloadProcess34 As String = "Verifying Programmer User ID"
    Public Const DownloadProcess35 As String = "0) Program ID"
    Public Const DownloadProcess36 As String = "Result checks LED on board."
    Public Const DownloadProcess37 As String = "Read Product Info"
    Public Const DownloadProcess38 As String = "Store Trim Value in EEPROM"
    Public Const DownloadProcess39 As String = "Trim Value(#1/#2):"
    Public Const DownloadProcess40 As String = "Finished !!!"
    Public Const DownloadProcess41 As String = "Configure Clock"
    Public Const DownloadProcess42 As String = "EEPROM area"
    Public Const DownloadProcess43 As String = "On-board Trim(On-site)"
    Public Const DownloadProcess44 As String = "Configure Controller"
    Public Const DownloadProcess45 As String = "Configure Slave"
    Public Const DownloadProcess46 As String = "Check Controller"
    Public Const DownloadProcess47 As String = "Keep IC Trim Value(Factory)"
    Public Const DownloadProcess48 As String = "Reading"
    Public Const DownloadProcess49 As String = "Destination File Not Specified"

    ''' <summary>
    ''' Separator text placed between sections of output.
    ''' </summary>
    Public Const NewSection As String = "+++++++++++++++++++++++"

    '########################################################
    'Constant Declaration
    '========================================================
    ' Max Recent File
    Public Const NumberofRecentFile As Integer = 9

    '========================================================
    ' Section : Content in Hardware NameBox at Main Interface
    '========================================================
    Public RecentProjectIndex As Integer
    Public RecentProgramFileIndex As Integer
    Public RecentDataFileIndex As Integer
    Public RecentCustomFileIndex As Integer
    ''' <summary>
    ''' An array declared with bound NumberofRecentFile (9) has indices 0 to 9, so each recent-file
    ''' list holds ten entries, one more than the constant's value.
    ''' </summary>
    Public RecentProjectBuffer(NumberofRecentFile) As String
    Public RecentProgramFileBuffer(NumberofRecentFile) As String
    Public RecentDataFileBuffer(NumberofRecentFile) As String
    Public RecentCustomFileBuffer(NumberofRecentFile) As String
    Public MSG_ISPBoard As String
    Public WhichInputMethod As Integer
    Public B_Description As String  '=BoardInfo.Description
    Public B_Serial As String       '=BoardInfo.SerialNumber
    Public B_SLP As String 'SLP number read from Board
    Public Const BoardNameError As String = "Board Name Error"
    Public SpecialProgrID As Board_USB_ID
    Public FactoryBoardID As Board_USB_ID
    Public RemotecBoardID As Board_USB_ID  'Remoteconfidential.txt
    Public TempBoardID As Board_USB_ID

    'Size of Unit
    Public BufferUnitSize As Integer
    '
    'Error State Definition from MSDN
    Public Const MnErrDeviceUnavailable As Integer = 68
    ''' <summary>
    ''' These are Visual Basic runtime error numbers for device and file failures, comparable with
    ''' Err.Number when an error is caught.
    ''' </summary>
    Public Const MnErrDiskNotReady As Integer = 71
    Public Const MnErrDeviceIO As Integer = 57
    Public Const MnErrDiskFull As Integer = 61
    Public Const ErrBadFileName As Integer = 64
    Public Const ErrBadFileNameOrNumber As Integer = 52
    Public Const ErrPathDoesNotExi As Integer = 76
    Public Const ErrBadFileMode As Integer = 54
    Public Const ErrFileAlreadyOpen As Integer = 55
    Public Const ErrInputPastEndOfFile As Integer = 62
    'Programmer Voltage value
    Public ProgramVoltage As Single
    Public ISP_MAIN_Caption1 As String
    Public ProjectNameA As String
    'HeaderDCX   1:HEX file,0:DCX project
    Public SourceFileType As Boolean
    Public D2XXDLL_ready As Integer

    'For AUTO.EXE
    Public AutoResult As Integer
    Public AutoFlagA As Boolean
    Public AutoStepA As Integer
    Public AutolCurPos As Long
    Public AutoSWA As String
    Public DN_Result As Integer
    'For AUTO.EXE
    Public FtyResult As Integer
    Public FtyFlagA As Boolean
    Public FtyStepA As Integer
    Public FtylCurPos As Long
    Public FtySWA As String

    ' ASCII, MVC Initial
    Public ProgUserID As Byte

    Public Scrx_X As Integer
    Public Scrx_Y As Integer
    Public Buzzer_Val As String
    Public IC_Program As String
    Public IC_Verify As String
    Public Trim_Method As String
    Public DCX_Trim_Method As String
    Public Tot_Dev As String
    Public DCX_Tot_Dev As String
    Public Const SETTINGS_Buzzer As String = "Buzzer:"
    Public Const SETTINGS_ICProg As String = "IC Programming:"
    Public Const SETTINGS_NumDevice As String = "Total Devices:"
    Public Const SETTINGS_OM As String = "Operating Mode:"
    Public Const SETTINGS_Family As String = "Family:"
    Public Const SETTINGS_Device As String = "Device:"
    Public Const SETTINGS_PartNo As String = "Part No:"
    Public Const SETTINGS_ProgramFlashSize As String = "Program Flash Size:"
    Public Const SETTINGS_ISPBoard As String = "ISP Board:" 'where to load correct BIOS first
    Public Const SETTINGS_CLK As String = "Input Oscillator Frequency:"
    Public Const SETTINGS_ProgramMemory As String = "Program Flash Memory:"
    Public Const SETTINGS_ProgramUnused As String = "Unused Bytes Filled Value (Program Flash Memory):"
    Public Const SETTINGS_ProgramLock As String = "Program Lock:"
    Public Const SETTINGS_DataMemory As String = "Data Flash Memory:"
    Public Const SETTINGS_DataUnused As String = "Unused Bytes Filled Value (Data Flash Memory):"
    Public Const SETTINGS_DataLock As String = "Data Lock:"
    Public Const SETTINGS_CustomInfo As String = "Input Customer Information:"
    Public Const SETTINGS_TrimType As String = "Trim Type:"
    Public Const SETTINGS_SLP_Rev As String = "SLP Version:"
    Public Const SETTINGS_DCX_Rev5_0_0 As String = "5.0.0"
    Public Const SETTINGS_DCX_Rev5_1_0 As String = "5.1.0"
    Public Const SETTINGS_SLP_RevValue As String = "7.1.0"
    Public Const SLP_RevA As String = "7.1.0"

    'Data & Program
    Public Const ComboDefaultText As String = "-Please Select-"
    Public Const ProgDefaultText As String = "-Please Specify-"
    Public Const ProgEMText As String = "-Compiler Output-"
    ' Combo1.Text in FileSelectionDlg
    Public Const DataDefaultText As String = "-Not Specified (Optional)-"
    Public Const CustDefaultText As String = "-Not Specified (Optional)-"

    '-----
    'For ControlSelectionDlg
    Public SPFC_DefaultText As String
    Public SLP_Path As String
    Public Const SoftwareSLP_FolderName As String = "SoftwareSLP"
    ''' <summary>
    ''' On 64-bit Windows a 32-bit process's view of HKEY_LOCAL_MACHINE\SOFTWARE is stored under
    ''' WOW6432Node, which is why a separate x64 key path exists alongside the x86 one.
    ''' </summary>
    Public Const SLP_Key_x86 As String = "SOFTWARE\Evririx"
    Public Const SLP_Key_x64 As String = "SOFTWARE\WOW6432Node\Evririx"
    Public SLP_Key As String
    Public UI_Mode() As String

    ''' <summary>
    ''' Every switch begins with "/"; several share a prefix (for example /SLP and its longer forms,
    ''' /S and /SLP...), so code matching them by prefix must test longer switches before shorter
    ''' ones.
    ''' </summary>
    Public Const EMT_cmd As String = "/EMT"
    Public Const DN_cmd As String = "/P"
    Public Const CLK_cmd As String = "/CLK"
    Public Const PID_cmd As String = "/ID"
    Public Const HEX_cmd As String = "/HEX"
    Public Const TRIM_cmd As String = "/TM"
    Public Const SID_cmd As String = "/S"
    Public Const Product_cmd As String = "/APR"
    Public Const SLPX_cmd As String = "/SLPX"
    Public Const SLPA_cmd As String = "/SLPA"
    Public Const SLPV_cmd As String = "/SLPV"
    Public Const SLPC_cmd As String = "/SLPC"
    Public Const SLPS_cmd As String = "/SLPS"
    Public Const SLPR_cmd As String = "/SLPR"
    Public Const SLPL_cmd As String = "/SLPL"
    Public Const SLPD_cmd As String = "/SLPD"
    Public Const SLPT_cmd As String = "/SLPT"
    Public Const SLPK_cmd As String = "/SLPK"
    Public Const SLPQ_cmd As String = "/SLPQ"
    Public Const SLPID_cmd As String = "/SLPID"
    Public Const SLPU_cmd As String = "/SLPU"
    Public Const SLPG_cmd As String = "/SLPG"
    Public Const CFU_cmd As String = "/CFU"
    Public Const PPT_cmd As String = "/PPT"
    Public Const SLPPI_cmd As String = "/SLPPI"
    Public Const SLPDI_cmd As String = "/SLDI"
    Public Const SLPA2R_cmd As String = "/SLPA2R"
    Public Const SLPPV_cmd As String = "/SLPPV"
    Public Const SLPUR_cmd As String = "/SLPUR"

    Public SLPX_Tot_Dev As String
    Public SLPX_Trim As String
    Public SLPQ_Qty As String
    Public SLPID_ID As String
    Public SLPU_Custom2 As String
    Public SLPUR_Custom As String
    Public SLPG_Voltage As String
    Public CFU_en As Boolean
    Public PPT_Port As Byte

    Public Const FileNotSpecifiedError As String = "File Not Specified."
    ''' <summary>
    ''' Error codes are not contiguous: they jump from 4 to 15, from 32 to 40 and from 66 to 70. A
    ''' new code must take a value not already listed, because callers tell failures apart only by
    ''' number.
    ''' </summary>
    Public Const EC_OK As Integer = 0
    Public Const EC_Unkown As Integer = 1
    Public Const EC_HSU_NG As Integer = 2
    Public Const EC_OpenDevice_NG As Integer = 3
    Public Const EC_MissFile As Integer = 4
    Public Const EC_XilinxPROM_NG As Integer = 15
    Public Const EC_PART_NO_MISMATCH As Integer = 20
    Public Const EC_ProdInfo_UC As Integer = 25
    Public Const EC_SLP_P4_Unknown As Integer = 26 ' P1234
    Public Const EC_SLP_P1_Unknown As Integer = 27 ' P1
    Public Const EC_SLP_P2_Unknown As Integer = 28 ' P2
    Public Const EC_SLP_P3_Unknown As Integer = 29 ' P3
    Public Const EC_RedX As Integer = 30 ' Programmer aging need to replace it
    Public Const EC_Trim_Corrupt As Integer = 31 ' Can not retrieve Trim Information from the board
    Public Const EC_Load_DLL As Integer = 32
    Public Const EC_ImportPROJ As Integer = 40
    Public Const EC_ImportPROJ_FileCorrupt As Integer = 41 ' DCX file is corrupted
    Public Const EC_ImportPROJ_NewParts As Integer = 42
    Public Const EC_InvalidInputFile As Integer = 55 ' Invalid Input File
    Public Const EC_WrongFileType As Integer = 56
    Public Const EC_UrlFileNotExist_A As Integer = 57
    Public Const EC_UrlFileNotExist_B As Integer = 58
    Public Const EC_UNCFileNotExist As Integer = 59
    Public Const EC_ImageCorrupt As Integer = 60
    Public Const EC_ProjID_NG As Integer = 61
    Public Const EC_USBSubID_Corrupt As Integer = 62
    Public Const EC_File_NG As Integer = 63
    Public Const EC_PartNotExist As Integer = 64
    Public Const EC_ImportPROJB As Integer = 65
    Public Const EC_ImportPROJB_NewParts As Integer = 66
    Public Const EC_Trim_NG As Integer = 70
    Public Const EC_MVC_NG As Integer = 71 ' Major Version Check
    Public Const EC_No_SLP_Board_NG As Integer = 72 ' No SLP Board
    Public Const EC_DestinationFileNotSpecified As Integer = 73

    Public Test_Xilinx_File As String
    Public TrimOE_Enable As Boolean
    Public TrimMode As Boolean
    Public TrimEMT As Boolean
    Public Const Trim_1 As Byte = &H1BS 'for SLP 4.0.1 or 4.0.2
    Public Const F2T_Trim_Default As String = "O"
    Public Const FST_Trim_Default As String = "O"
    Public Const FLT_Trim_Default As String = "O"
    Public Err_ShowEn As Boolean

    '   Debug Control because ,tempory file name directory
    '    is defined in FRW.txt ,debug control directory ,so no need to debug and release

    '
    Public Const File_A As String = "stop_test.tmp" ' Terminate Communication
    Public Const File_B As String = "develop.tmp"
    Public Const File_C As String = "debug_modeA.tmp"

    '"write-user.tmp" used for "send the user ID to flash user ID"
    'TM60P16, TM50F92x2, TM50F47x2, TM50FC21x2
    '[Device].txt defines a temperary path for "write-user.tmp".
    Public Const File_D As String = "write-user.tmp"
    '"write.tmp" is used for the following:
    'a) CU4F92x, TM37F637, TM50F14, TM50F16 (bits stream file)
    'b) TM37F733 used to send Flash ROM Code to Flash ROM in Epoxy board
    'tmp file, tmp command
    Public Const File_E As String = "write.tmp" ' tmp file[Device].txt defines a temperary path for this file.

    Public Const File_M As String = "debug.txt" 'to indicate what cmd sent & recv ,no use for normal user
    Public Const File_Append As String = "debug_append.txt"
    Public Const File_P As String = "Machine_status.txt" 'no use for normal user
    Public Const File_R As String = "debug_pms.txt" ' file [Device].txt defines a temperary path for File_R
    'tmp command
    Public Const File_N As String = "command.tmp" ' Send command [Device].txt defines a temperary path for File_N.
    Public Const File_S As String = "command2.tmp" ' Recv command
    Public Const File_T As String = "read.tmp" ' Recv data
    Public Const File_U As String = "program4.tmp"
    Public Const File_1A As String = "write4.tmp"
    Public Const File_1B As String = "command4w.tmp"
    Public Const File_1C As String = "command4r.tmp"
    Public Const File_1D As String = "read4.tmp"
    Public Const File_1E As String = "data4.tmp"
    Public Const File_5A As String = "write5.tmp"
    Public Const File_5B As String = "command5w.tmp"
    Public Const File_5C As String = "command5r.tmp"
    Public Const File_5D As String = "read5.tmp"
    Public Const File_5E As String = "data5.tmp"
    Public Const File_6A As String = "write6-test.tmp"
    ''' <summary>
    ''' Size in bytes of a product information file, per the unit comment.
    ''' </summary>
    Public Const ProductInfoDFileSize As Integer = 72  'unit:byte

    'var.txt
    Public Const File_F As String = "DN.txt"
    Public Const File_G As String = "AUTO.txt"
    Public Const File_H As String = "VERIFY.txt"
    Public Const File_Q As String = "Programmer.txt"
    'System folder
    Public sFile_SYS As String
    Public Const File_J As String = "Directory.tmp"
    Public Const File_K As String = "DC6688_AN098.pdf"
    Public Const File_L As String = "SLP User Manual.pdf"
    Public Const Link_rootA As String = "https://docs.vendor.example/TechDoc/RedirectLink/"
    Public Const File_ext_htm As String = ".htm"
    Public Const Link_A As String = "https://docs.vendor.example/TechDoc/RedirectLink/SLP.htm"
    Public Const Link_B As String = "https://docs.vendor.example/TechDoc/RedirectLink/SLP_Manual.htm"
    Public Const Link_C As String = "https://docs.vendor.example/TechDoc/RedirectLink/SLP_Manual_Supplementary.htm"
    Public Const Link_D As String = "https://docs.vendor.example/TechDoc/RedirectLink/Products.htm"
    Public Const Log_Key As String = "LOG_KEY_PLACEHOLDER"

    Public ErrLineNo As Integer 'to indicate which line in the codes brings the error message ,no use for normal user
    Public ShowMsgMode As Integer

    ''' <summary>
    ''' Default main window size in pixels, 900 wide and 424 high.
    ''' </summary>
    Public Const Main_Win_Width_A As Integer = 900
    Public Const Main_Win_Height_A As Integer = 424
    'System folder
    Public Const sDCRoot As String = "Evririx"
    Public Const sPath_SLP As String = "SLP"
    Public Const sPath_LogRecord As String = "Log"
    Public Const sPath_TempC As String = "TempC"
    Public Const Setting_BLK As Integer = 256
    Public Const sPath_TempA As String = "TempA"
    Public Const sPath_TempB As String = "TempB"

    '
    Public Const DCMP_Ver As Integer = 32
    Public Const FieldSize_FileType As Integer = 1
    Public Const FieldSize_FileNameA As Integer = 4
    Public Const FieldSize_FileA As Integer = 4
    Public Const FieldSize_FileCreateDate As Integer = 4
    Public Const FieldSize_FileModifyDate As Integer = 4
    ''' <summary>
    ''' Each field starts where the previous one ends: version at 3 for 2 bytes reaches 4, the
    ''' checksum starts at 5 and its 8 bytes end at 12, the size starts at 13 and its 4 bytes end at
    ''' 16, and the file count starts at 17. Changing one size means shifting every later start.
    ''' </summary>
    Public Const FieldSt_Version As Integer = 3
    Public Const FieldSize_DCMPVer As Integer = 2
    Public Const FieldSt_DCMPfileCS As Integer = 5
    Public Const FieldSize_DCMPfileCS As Integer = 8 'unit:byte  (not byte pair, (ex. FF -- 2 bytes)
    Public Const FieldSt_DCMPfileSize As Integer = 13
    Public Const FieldSize_DCMPfileSize As Integer = 4
    Public Const FieldSt_NoFile As Integer = 17
    Public Const FieldSize_NoFile As Integer = 4
    Public DCMP_fileCS As Long

    'GET DCX's operating mode
    Public iOperatingMode As Integer
    Public EnableReadOM As Boolean
    Public Const V1 As Double = 3.605
    Public Const x1 As Integer = 174
    Public Const V2 As Double = 1.735
    Public Const x2 As Integer = 25
    '
    Public File_M_Append As Boolean

    Public MB_sTitle As String
    Public MB_sMessageK As String
    Public MB_Linklabel1_sMessage As String
    Public MB_Linklabel1_sAddress As String

    Public DcmSelectWhichFamily As String
    Public DcmSelectWhichDevice As String
    Public DcmSelectWhichPartNo2 As String

    '===
    Public Const Controller_Idle As Integer = 0
    Public Const Controller_Busy As Integer = 1
    ''' <summary>
    ''' 170 is &amp;HAA (binary 10101010) and 85 is &amp;H55 (binary 01010101), bitwise complements
    ''' of each other, and both differ from the idle and busy values 0 and 1.
    ''' </summary>
    Public Const Controller_ActionSuccess As Integer = 170
    Public Const Controller_ActionNG As Integer = 85
    Public OnePageConfig_UI As UI_A

    Public Hw1 As hardware_settings
    Public ProjectProfileTarget As ProjectProfile
    Public NowProjectProfile As ProjectProfile
    Public ProjectProfileController As ProjectProfile
    Public ProjectProfileSlave As ProjectProfile
    Public LPTAddr(2) As Long
    ''' <summary>
    ''' Bound 4 gives CheckSum five slots, indices 0 to 4.
    ''' </summary>
    Public CheckSum(4) As Long
    Public Const SlaveAdr_IOExpander As Byte = &HA7S
    ''' <summary>
    ''' Bound 7 gives OTP_CTRL eight bytes, indices 0 to 7.
    ''' </summary>
    Public OTP_CTRL(7) As Byte
    Public Const ReadSFR_Byte As Byte = 3 ' 3:Read SFR ,5.0=60%    'new
    Public Const WriteSFR_Byte As Byte = &H89S   '=A80=80% old
    Public Const WriteSFR_Bit As Byte = &H8DS   '====85%      'new
    ''' <summary>
    ''' 0 for write and 1 for read match the direction bit that follows the 7-bit address in an I2C
    ''' address byte.
    ''' </summary>
    Public Const I2C_WR As Byte = 0
    Public Const I2C_RD As Byte = 1
    Public ControllerFWDebug As String
    Public Const ChecksumInit As Integer = 0
    'Checksum initial value dividor

    Public ControllerUseEmulator1TS As Boolean = False  'False: to Real controller
    ''' <summary>
    ''' Size in bytes of the second customer information file, per the unit comment.
    ''' </summary>
    Public Const CustomInfo2_FileSize As Integer = 640 'unit:byte   'define at [controller].txt
    Public Const Timeout_USB2_SelectProgCh As Integer = &H0S
    Public Const Timeout_USB2_SetVoltage As Integer = &H0S
    ''' <summary>
    ''' Port selections: 0 closes all, 1 and 2 pick one port, and 255 (&amp;HFF) leaves all open.
    ''' </summary>
    Public Const Port_Emulator As Byte = 2  'for Port Separated
    Public Const Port_Prog As Byte = 1
    Public Const Port_CloseAll As Byte = 0
    Public Const Port_Default_Normal As Byte = &HFFS '255 ==; Normal not separate, open all port, can use to recieve detected Port number
    Public SLPverion As String

    ''' <summary>
    ''' Single-bit masks, BIT7 = 128 down to BIT0 = 1; combine them with Or, so BIT7 Or BIT0 =
    ''' &amp;H81, and test a bit with (value And BITn) &lt;&gt; 0.
    ''' </summary>
    Public Const BIT7 As Byte = 1 << 7
    Public Const BIT6 As Byte = 1 << 6
    Public Const BIT5 As Byte = 1 << 5
    Public Const BIT4 As Byte = 1 << 4
    Public Const BIT3 As Byte = 1 << 3
    Public Const BIT2 As Byte = 1 << 2
    Public Const BIT1 As Byte = 1 << 1
    Public Const BIT0 As Byte = 1 << 0

    Public Frm_Location As Point = New Point(196, 136)
    ''' <summary>
    ''' Read once when the module initializes, so a culture change made later in the process is not
    ''' reflected here; the value is "," in cultures that write decimals with a comma.
    ''' </summary>
    Public DecSeparator As Char = CChar(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    ''' <summary>
    ''' These flags are stored as the strings "False" and "True", not as Booleans, so compare them
    ''' as text.
    ''' </summary>
    Public GenTmp As String = "False"
    Public OwTmp As String = "False"
    Public MainTitle As String = "SLP.exe"
    Public SubTitle As String = ""
    Public Title_OperatingMode As String = ""
    ''' <summary>
    ''' Both tooltips are created once at module initialization and shared by any form that attaches
    ''' them.
    ''' </summary>
    Public toolTip_DataFile As New ToolTip
    Public toolTip_CustFile As New ToolTip

    ''' <summary>
    ''' Option_1 of CalBufferSize: Base counts 16-byte units.
    ''' </summary>
    Public Enum EraseSizeEnum
        Base = 2
    End Enum

    ''' <summary>
    ''' Converts a count of units into bytes: option 1 multiplies by 512, option 2 by 16, so 256
    ''' units gives 131072 or 4096 bytes respectively.
    ''' </summary>
    Public Function CalBufferSize(BufferSize As Long, Option_1 As Integer) As Long
        ' Left at its default of 0, so any option other than 1 or 2 makes the function return 0.
        Dim BufferSizeA As Long
        If Option_1 = 1 Then
            BufferSizeA = BufferSize * 512
        ElseIf Option_1 = 2 Then
            BufferSizeA = BufferSize * 16
        End If
        Return BufferSizeA
    End Function

    ''' <summary>
    ''' ChDir alone does not switch drives, so ChDrive runs first; afterwards relative file names
    ''' across the whole process resolve against Path.
    ''' </summary>
    Public Sub SetDirectoryPath(Path As String)
        ChDrive(Path)
        ChDir(Path)
    End Sub

    ''' <summary>
    ''' Returns a buffer of LastBufferAIndex + 1 bytes. Indices 0 to LastBufferAIndex - 1 hold the
    ''' image, and the extra last byte holds a status: 0 loaded, 1 file missing, 2 binary too large,
    ''' 3 empty line in hex, 4 malformed hex record, 5 record beyond the buffer, 6 any other runtime
    ''' error. Callers must check that byte, because every path returns a buffer.
    ''' </summary>
    Public Function ReadBinaryToBuffer(FillNotUsedByteValue As Integer, LastBufferAIndex As Long, FileName1 As String, Optional Message1 As String = "") As Byte()
        Dim LineNo As Integer
        Dim HexReader As IO.StreamReader = Nothing
        Dim HexLine As String
        Dim RecordLength As Integer
        Dim RecordAddress As Long
        Dim ExtAddress As Long
        Dim RecordType As Byte
        Dim Index As Long
        Dim PatternIndex As Long
        Dim FileLength As Long
        ' Bound 3 gives four bytes, but the fill loop cycles PatternIndex through 0, 1 and 2 only,
        ' so the pattern repeats every three bytes.
        Dim FillPattern(3) As Byte
        ' Any runtime error not routed elsewhere, such as a failed read or a bad conversion in
        ' OneByteValue, lands at UnknownError and sets status 6.
        On Error GoTo UnknownError
        Dim BufferA() As Byte
        Dim FileExt As String = IO.Path.GetExtension(FileName1)
        ' The extra element beyond the image is the status slot; as a fresh array it starts at 0,
        ' which the non-hex and hex success paths rely on.
        ReDim BufferA(LastBufferAIndex)

        ' Binary and .tmp images always use &HFF for unused bytes, whatever FillNotUsedByteValue
        ' says; only other extensions consult that setting.
        If FileExt.ToLower() = ".bin" Or FileExt.ToLower() = ".tmp" Then
            FillPattern(0) = 255
            FillPattern(1) = 255
            FillPattern(2) = 255
        Else
            Select Case FillNotUsedByteValue
                Case 0
                    FillPattern(0) = 0
                    FillPattern(1) = 0
                    FillPattern(2) = 0
                Case 1
                    FillPattern(0) = 255
                    FillPattern(1) = 255
                    FillPattern(2) = 255
                ' Case 2 assigns nothing, so the pattern stays at the array's initial zeros and
                ' fills like case 0.
                Case 2
                Case 3
                    ' Case 3 repeats 02 00 00, so the first six bytes become 02 00 00 02 00 00.
                    FillPattern(0) = 2
                    FillPattern(1) = 0
                    FillPattern(2) = 0
            End Select
        End If

        ' The loop stops at LastBufferAIndex - 1, leaving the status slot untouched at 0.
        PatternIndex = 0
        For Index = 0 To LastBufferAIndex - 1
            BufferA(Index) = FillPattern(PatternIndex)
            PatternIndex = PatternIndex + 1
            If PatternIndex > 2 Then
                PatternIndex = 0
            End If
        Next

        ' A missing file still yields the fully pre-filled buffer, marked with status 1.
        If Not IO.File.Exists(FileName1) Then
            BufferA(LastBufferAIndex) = 1
            Return BufferA
        End If

        If FileExt.ToLower() = ".bin" Or FileExt.ToLower() = ".tmp" Then
            ' A file exactly LastBufferAIndex bytes long fits, filling indices 0 to
            ' LastBufferAIndex - 1; one byte more is rejected with status 2.
            If FileLen(FileName1) > LastBufferAIndex Then
                Public2.DisplayErrMessage(ShowMsgMode, Message1 & " File larger than memory size !! ", sFile_SYS, ErrLineNo, MsgBoxStyle.Exclamation, " Error ")
                BufferA(LastBufferAIndex) = 2
                Return BufferA
            End If
            ' ReadAllBytes returns a new array sized to the file, discarding the pre-filled
            ' buffer, so the tail has to be grown and filled again below.
            BufferA = My.Computer.FileSystem.ReadAllBytes(FileName1)
            ' Grows the array back to LastBufferAIndex + 1 elements while keeping the file bytes;
            ' the added elements start at 0.
            ReDim Preserve BufferA(LastBufferAIndex)
            BufferA(LastBufferAIndex) = 0
            FileLength = FileLen(FileName1)
            ' Pads from the end of the file up to the last image byte with &HFF; for a 1000-byte
            ' file and LastBufferAIndex 4096, indices 1000 to 4095 are set.
            For Index = FileLength To LastBufferAIndex - 1
                BufferA(Index) = FillPattern(0)
            Next
        End If

        ' Parses Intel HEX records of the form :LLAAAATT followed by the data and a checksum. Mid
        ' is 1-based, so position 1 is the colon, 2-3 the length, 4-7 the address, 8-9 the type
        ' and data starts at 10.
        If FileExt.ToLower() = ".hex" Then
            LineNo = 0
            ExtAddress = 0
            HexReader = New IO.StreamReader(FileName1)
            HexLine = HexReader.ReadLine()
            Do While HexLine IsNot Nothing
                ' An empty line anywhere before the end-of-file record counts as a corrupted file,
                ' status 3, rather than a format error.
                If HexLine = "" Then
                    HexReader.Close()
                    GoTo FileCorrupted
                End If
                ' Nine characters are the minimum needed to read the colon, length, address and
                ' type fields.
                If Len(HexLine) < 9 Then
                    HexReader.Close()
                    GoTo HexFileError
                End If
                RecordLength = OneByteValue(HexLine, 2)
                RecordAddress = OneByteValue(HexLine, 4) * 256 + OneByteValue(HexLine, 6)
                RecordType = OneByteValue(HexLine, 8)
                ' Type 4 sets the upper 16 bits of the address: a value of 0001 gives ExtAddress
                ' 65536, so a following data record at 0010 is placed at 65552.
                If RecordType = 4 Then
                    If Len(HexLine) < 13 Then
                        HexReader.Close()
                        GoTo HexFileError
                    End If
                    ExtAddress = (OneByteValue(HexLine, 10) * 256 + OneByteValue(HexLine, 12)) * 65536
                ElseIf RecordType = 2 Then
                    If Len(HexLine) < 13 Then
                        HexReader.Close()
                        GoTo HexFileError
                    End If
                    ExtAddress = (OneByteValue(HexLine, 10) * 256 + OneByteValue(HexLine, 12)) * 16
                ElseIf RecordType = 1 Then
                    If HexLine = ":00000001FF" Then
                        BufferA(LastBufferAIndex) = 0
                        Exit Do
                    End If
                    HexReader.Close()
                    GoTo HexFileError
                ElseIf RecordType = 0 Then
                    ' Needs the colon, 8 header characters, two per data byte and 2 checksum
                    ' characters. For ":0400100001020304E2", 11 + 4 * 2 = 19, which is the line's
                    ' length.
                    If Len(HexLine) < 11 + RecordLength * 2 Then
                        HexReader.Close()
                        GoTo HexFileError
                    End If
                    RecordAddress = ExtAddress + RecordAddress
                    ' The last byte written must sit below LastBufferAIndex, so hex data can never
                    ' overwrite the status slot; a 4-byte record at LastBufferAIndex - 4 fits, one
                    ' at LastBufferAIndex - 3 does not.
                    If Not (RecordAddress + RecordLength - 1 < LastBufferAIndex) Then
                        HexReader.Close()
                        GoTo AddressError
                    End If
                    ' Data byte i is read from position 10 + 2 * i, so with the example record
                    ' above the bytes 01 02 03 04 land at 16 to 19.
                    For Index = 0 To RecordLength - 1
                        BufferA(RecordAddress + Index) = OneByteValue(HexLine, CInt(10 + 2 * Index))
                    Next
                Else
                    ' Record types 3 and 5, or any unknown type, end at status 6; the UnknownError
                    ' handler closes the reader.
                    GoTo UnknownError
                End If
                HexLine = HexReader.ReadLine()
                LineNo = LineNo + 1
            Loop
            ' Running out of lines without an end-of-file record still returns status 0.
            HexReader.Close()
        End If
        ' For extensions other than .bin, .tmp and .hex, the pattern-filled buffer is returned
        ' unchanged with status 0.
        Return BufferA

FileCorrupted:
        Public2.DisplayErrMessage(ShowMsgMode, "File Corrupted !", sFile_SYS, ErrLineNo, MsgBoxStyle.Critical, Nothing)
        ' Each error label writes its own status code after showing the message, so callers can
        ' react without parsing the message text.
        BufferA(LastBufferAIndex) = 3
        Return BufferA

HexFileError:
        Public2.DisplayErrMessage(ShowMsgMode, "Hex File Error !!", sFile_SYS, ErrLineNo, MsgBoxStyle.Critical, " Error ")
        BufferA(LastBufferAIndex) = 4
        Return BufferA

AddressError:
        Public2.DisplayErrMessage(ShowMsgMode, Message1 & " File larger than memory size !!", sFile_SYS, ErrLineNo, MsgBoxStyle.Critical, " Address Error ")
        BufferA(LastBufferAIndex) = 5
        Return BufferA

UnknownError:
        ' UnknownError can be reached before or after the reader is opened, so it closes the
        ' reader only when one exists; the other labels are reached after an explicit Close.
        If HexReader IsNot Nothing Then
            HexReader.Close()
        End If
        Public2.DisplayErrMessage(ShowMsgMode, "Unknown Error !", sFile_SYS, ErrLineNo, MsgBoxStyle.Critical, Nothing)
        BufferA(LastBufferAIndex) = 6
        Return BufferA
    End Function

    ''' <summary>
    ''' Compares bytes StartAddress to EndAddress inclusive. Option 1 compares FileName1 with
    ''' FileName2; option 2 compares FileName2 with a blank image of all &amp;HFF. Returns 0 when
    ''' all match or the option is neither 1 nor 2, 1 on any mismatch, 2 when StartAddress exceeds
    ''' EndAddress, and 3 on any runtime error, such as a missing file or an address past a file's
    ''' end.
    ''' </summary>
    Public Function DC_Verify(BufferSize As Integer, FileName1 As String, FileName2 As String, StartAddress As Long, EndAddress As Long, Option_1 As Integer) As Integer
        On Error GoTo ErrorHandler
        Dim Index As Long
        Dim BufferA() As Byte
        Dim BufferB() As Byte
        Dim SizeA As Long
        Dim SizeB As Long
        ' BufferSize is in 16-byte units, so 256 gives 4096 bytes with indices 0 to 4095.
        SizeA = CalBufferSize(BufferSize, 2)
        ReDim BufferA(SizeA - 1)
        SizeB = CalBufferSize(BufferSize, 2)
        ReDim BufferB(SizeB - 1)
        ' ReadAllBytes replaces both pre-sized arrays, so in this branch only the files' own
        ' lengths limit the address range.
        If Option_1 = 1 Then
            BufferA = My.Computer.FileSystem.ReadAllBytes(FileName1)
            BufferB = My.Computer.FileSystem.ReadAllBytes(FileName2)
            If StartAddress <= EndAddress Then
                For Index = StartAddress To EndAddress
                    ' The loop does not stop at the first difference; the result is 1 however many
                    ' bytes differ.
                    If BufferA(Index) <> BufferB(Index) Then
                        DC_Verify = 1
                    End If
                Next
            Else
                DC_Verify = 2
            End If
        ElseIf Option_1 = 2 Then
            ' Builds the blank reference image of SizeA bytes of &HFF; EndAddress must stay below
            ' SizeA and within FileName2's length, or the error handler returns 3.
            For Index = 0 To SizeA - 1
                BufferA(Index) = 255
            Next
            BufferB = My.Computer.FileSystem.ReadAllBytes(FileName2)
            If StartAddress <= EndAddress Then
                For Index = StartAddress To EndAddress
                    If BufferA(Index) <> BufferB(Index) Then
                        DC_Verify = 1
                    End If
                Next
            Else
                DC_Verify = 2
            End If
        End If
        Exit Function

ErrorHandler:
        ' Reached through On Error from any failing read or index, and overrides any earlier 1 or
        ' 2.
        DC_Verify = 3
    End Function

    ''' <summary>
    ''' Switches drive and directory to Path before writing, so a relative FileName lands in Path
    ''' and the process's current directory stays changed afterwards; passing False for append
    ''' overwrites any existing file.
    ''' </summary>
    Public Sub SaveFile(FileName As String, Path As String, ByRef BufferA() As Byte)
        ChDrive(Path)
        ChDir(Path)
        My.Computer.FileSystem.WriteAllBytes(FileName, BufferA, False)
    End Sub

    ''' <summary>
    ''' Reads two hex digits starting at the 1-based Position, with the first as the high nibble:
    ''' "3F" gives 3 * 16 + 15 = 63. Lowercase digits work because each character is upper-cased
    ''' first.
    ''' </summary>
    Public Function OneByteValue(InString As String, Position As Integer) As Byte
        Dim SingleChar As String = UCase(Mid(InString, Position, 1))
        Dim HighNibble As Integer = StrToNumber(SingleChar)
        SingleChar = UCase(Mid(InString, Position + 1, 1))
        Return CByte(StrToNumber(SingleChar) + HighNibble * 16)
    End Function

    ''' <summary>
    ''' Digits 0 to 9 map through their character codes minus 48, and letters map from A = 10, so
    ''' "A" gives 10 and "F" gives 15; a letter beyond F gives a number above 15.
    ''' </summary>
    Public Function StrToNumber(ByRef SingleChar As String) As Integer
        If IsNumeric(SingleChar) Then
            Return Asc(SingleChar) - 48
        Else
            Return Asc(SingleChar) - 65 + 10
        End If
    End Function

End Module
