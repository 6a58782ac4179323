Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Because this is a Module, every declaration is Shared and callable project-wide without
''' qualification.
''' </summary>
Module DLL
    ''' <summary>
    ''' PathStr is passed ByVal as an in-only wide string, so the native side cannot hand a changed
    ''' path back through it. The result is a 16-bit Short.
    ''' </summary>
    Public Declare Unicode Function directory Lib "PFLASH1.dll" Alias "directory" (ByVal PathStr As String) As Short
    ''' <summary>
    ''' Both arguments travel as 16-bit values and the result as a single unsigned byte, so only 0
    ''' to 255 can reach the caller.
    ''' </summary>
    Public Declare Unicode Function extract_byte_from_integer Lib "PFLASH1.dll" Alias "extract_byte_from_integer" (ByVal value As Short, ByVal Option_1 As Short) As Byte

    ''' <summary>
    ''' The hardware_settings_* family shares one shape: item, BoardName, Timeout, Flash_Chip,
    ''' SrcFile and DesFile, with a UInt32 result. The Short arguments are limited to -32768 to
    ''' 32767. Callers choose a board variant by calling a different function name, not by passing
    ''' different arguments.
    ''' </summary>
    Public Declare Unicode Function hardware_settings_usb3_01 Lib "PFLASH1.dll" Alias "hardware_settings_usb3_01" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32

    Public Declare Unicode Function hardware_settings_usb2_02 Lib "PFLASH1.dll" Alias "hardware_settings_usb2_02" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    ''' <summary>
    ''' This has the same signature as usb2_02 and the usb3 variant. Only the exported entry point
    ''' differs.
    ''' </summary>
    Public Declare Unicode Function hardware_settings_usb2_01 Lib "PFLASH1.dll" Alias "hardware_settings_usb2_01" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FLX
    Public Declare Unicode Function hardware_settings_usb2_DC6688FLX Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688FLX" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FSX
    Public Declare Unicode Function hardware_settings_usb2_DC6688FSX Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688FSX" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FLB
    Public Declare Unicode Function hardware_settings_usb2_DC6688FLB Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688FLB" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FSB 
    Public Declare Unicode Function hardware_settings_usb2_DC6688FSB Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688FSB" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688F30S 
    Public Declare Unicode Function hardware_settings_usb2_DC6688F30S Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688F30S" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32

    '-------DC6688FL32
    Public Declare Unicode Function hardware_settings_usb2_DC6688FL32 Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688FL32" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6088F5
    Public Declare Unicode Function hardware_settings_usb2_DC6088F5 Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6088F5" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688F16A
    Public Declare Unicode Function hardware_settings_usb2_DC6688F16A Lib "PFLASH1.dll" Alias "hardware_settings_usb2_DC6688F16A" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32

    ''' <summary>
    ''' OptionA is Optional with a default of 0, so a call that omits it still passes 0. VB compiles
    ''' the default into each call site, so changing it requires rebuilding the callers.
    ''' </summary>
    Public Declare Unicode Function hardware_settings_usb_02 Lib "PFLASH1.dll" Alias "hardware_settings_usb_02" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String, Optional ByVal OptionA As Short = 0) As UInt32
    ''' <summary>
    ''' Unlike usb_02, OptionA is required here, so every caller must state it explicitly.
    ''' </summary>
    Public Declare Unicode Function hardware_settings_usb_01 Lib "PFLASH1.dll" Alias "hardware_settings_usb_01" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String, ByVal OptionA As Short) As UInt32
    '-------DC6688FLX
    Public Declare Unicode Function hardware_settings_usb_DC6688FLX Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688FLX" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FSX
    Public Declare Unicode Function hardware_settings_usb_DC6688FSX Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688FSX" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FLB
    Public Declare Unicode Function hardware_settings_usb_DC6688FLB Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688FLB" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FSB 
    Public Declare Unicode Function hardware_settings_usb_DC6688FSB Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688FSB" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688F2SCN
    Public Declare Unicode Function hardware_settings_usb_DC6688F2SCN Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688F2SCN" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688F30S 
    Public Declare Unicode Function hardware_settings_usb_DC6688F30S Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688F30S" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688FL32
    Public Declare Unicode Function hardware_settings_usb_DC6688FL32 Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688FL32" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32
    '-------DC6688F05S
    Public Declare Unicode Function hardware_settings_usb_DC6688F05S Lib "PFLASH1.dll" Alias "hardware_settings_usb_DC6688F05S" (ByVal item As Short, ByVal BoardName As String, ByVal Timeout As Short, ByVal Flash_Chip As Short, ByVal SrcFile As String, ByVal DesFile As String) As UInt32


    ''' <summary>
    ''' Status is ByRef, so the native code gets a pointer to a UInt32 and writes its result into
    ''' the caller's variable. Passing a literal still compiles, but the written value is lost in a
    ''' temporary.
    ''' </summary>
    Public Declare Unicode Sub EndTalkXilinx Lib "PFLASH1.dll" Alias "EndTalkXilinx" (ByRef Status As UInt32)
    'DC6688FL32T
    Public Declare Unicode Function Init_MAX7301_DC6688FL32T Lib "PFLASH1.dll" Alias "Init_MAX7301_DC6688FL32T" (ByVal fosc As UInt32) As UInt32

    ''' <summary>
    ''' Channel is a 32-bit Integer, unlike the Short arguments used by PFLASH1.dll.
    ''' </summary>
    Public Declare Unicode Function XilinxPROM Lib "PROM.dll" Alias "XilinxPROM" (ByVal pzXsvfFileName As String, ByVal Channel As Integer) As Integer
    ''' <summary>
    ''' It takes no input, so whatever it tests is decided entirely inside PROM.dll.
    ''' </summary>
    Public Declare Unicode Function XilinxPROM_Test Lib "PROM.dll" Alias "XilinxPROM_Test" () As Integer
    ''' <summary>
    ''' This mirrors directory and directoryB, one per native library, each taking a wide path and
    ''' returning a Short.
    ''' </summary>
    Public Declare Unicode Function DirectoryPROM Lib "PROM.dll" Alias "DirectoryPROM" (ByVal PathStr As String) As Short

    Public Declare Unicode Function directoryB Lib "FTD2JtagSPI.dll" Alias "directoryB" (ByVal PathStr As String) As Short
    ''' <summary>
    ''' No charset keyword is given, so the default is Ansi. That has no effect here because no
    ''' strings cross the boundary.
    ''' </summary>
    Public Declare Function LoadD2XXDLL Lib "FTD2JtagSPI.dll" Alias "LoadD2XXDLL" () As Integer
    ''' <summary>
    ''' As a Sub, the native unload returns nothing, so a failure cannot be detected from this side.
    ''' </summary>
    Public Declare Sub UnLoadD2XXDLL Lib "FTD2JtagSPI.dll" Alias "UnLoadD2XXDLL" ()

    ''' <summary>
    ''' OpenDevice, OpenDevice5, OpenDevice_EDP and OpenDevice4 share Description and SerialNum as
    ''' wide strings. The third UInt32 is Clk_Div in all of them except OpenDevice4, where that slot
    ''' is a BaudRate.
    ''' </summary>
    Public Declare Unicode Function OpenDevice Lib "FTD2JtagSPI.dll" Alias "OpenDevice" (ByVal Description As String, ByVal SerialNum As String, ByVal Clk_Div As UInt32) As Integer
    Public Declare Unicode Function OpenDevice5 Lib "FTD2JtagSPI.dll" Alias "OpenDevice5" (ByVal Description As String, ByVal SerialNum As String, ByVal Clk_Div As UInt32) As Integer
    Public Declare Unicode Function OpenDevice_EDP Lib "FTD2JtagSPI.dll" Alias "OpenDevice_EDP" (ByVal Description As String, ByVal SerialNum As String, ByVal Clk_Div As UInt32) As Integer
    ''' <summary>
    ''' OtherInfo is marshaled ByRef as a BSTR, so the native code receives a pointer to it and may
    ''' replace it. Whatever text it leaves there is copied back into the caller's String after the
    ''' call.
    ''' </summary>
    Public Declare Unicode Function OpenDevice_EDP2 Lib "FTD2JtagSPI.dll" Alias "OpenDevice_EDP2" (ByVal Description As String, ByVal SerialNum As String, ByVal Clk_Div As UInt32, <MarshalAs(UnmanagedType.BStr)> ByRef OtherInfo As String) As Integer
    Public Declare Unicode Function OpenDevice4 Lib "FTD2JtagSPI.dll" Alias "OpenDevice4" (ByVal Description As String, ByVal SerialNum As String, ByVal BaudRate As UInt32) As Integer
    ''' <summary>
    ''' wVID and wPID are unsigned 16-bit values covering 0 to 65535.
    ''' </summary>
    Public Declare Unicode Function Reload_Driver Lib "FTD2JtagSPI.dll" Alias "Reload_Driver" (ByVal wVID As UInt16, ByVal wPID As UInt16) As UInt32
    ''' <summary>
    ''' The three Close variants take no handle, so the device they close is whatever the native
    ''' library is currently holding.
    ''' </summary>
    Public Declare Sub CloseDevice3 Lib "FTD2JtagSPI.dll" Alias "CloseDevice3" ()
    Public Declare Sub CloseDevice2 Lib "FTD2JtagSPI.dll" Alias "CloseDevice2" ()
    Public Declare Sub CloseDevice Lib "FTD2JtagSPI.dll" Alias "CloseDevice" ()

    ''' <summary>
    ''' OtherInfo is ByVal here, so unlike OpenDevice_EDP2 no text comes back through it.
    ''' </summary>
    Public Declare Unicode Function ProgramDevice Lib "FTD2JtagSPI.dll" Alias "ProgramDevice" (ByVal Description As String, ByVal SerialNum As String, ByVal OtherInfo As String) As Integer
    ''' <summary>
    ''' Both times are 32-bit Integers passed by value, and their units are set by the native code.
    ''' </summary>
    Public Declare Sub ResetXilinx Lib "FTD2JtagSPI.dll" Alias "ResetXilinx" (ByVal time_t1 As Integer, ByVal time_t2 As Integer)
    ''' <summary>
    ''' There is no Alias, so the export is looked up by the declared name ChkDLLVer itself.
    ''' Renaming this function would break the lookup.
    ''' </summary>
    Public Declare Function ChkDLLVer Lib "FTD2JtagSPI.dll" (ByVal DriverVer As Integer) As Integer

    ''' <summary>
    ''' Read_UART and Write_UART take no buffer, so any data they move stays in native storage and
    ''' only an Integer result crosses over.
    ''' </summary>
    Public Declare Function Read_UART Lib "FTD2JtagSPI.dll" Alias "Read_UART" () As Integer
    Public Declare Function Write_UART Lib "FTD2JtagSPI.dll" Alias "Write_UART" () As Integer
    ''' <summary>
    ''' Timeout is a Double, an 8-byte float, unlike the Short timeouts in PFLASH1.dll.
    ''' </summary>
    Public Declare Unicode Function Write_FILE_UART_2 Lib "FTD2JtagSPI.dll" Alias "Write_FILE_UART_2" (ByVal FileName As String, ByVal WriteSize As Integer, ByVal Timeout As Double) As Short
    ''' <summary>
    ''' This takes the same file, size and timeout as the write call, plus an Option1 Integer placed
    ''' before Timeout. Callers must keep that position when passing arguments.
    ''' </summary>
    Public Declare Unicode Function Read_FILE_UART_2 Lib "FTD2JtagSPI.dll" Alias "Read_FILE_UART_2" (ByVal FileName As String, ByVal WriteSize As Integer, ByVal Option1 As Integer, ByVal Timeout As Double) As Short

    ''' <summary>
    ''' Channel choice is made through separate no-argument calls rather than a parameter, so the
    ''' selection is held on the native side.
    ''' </summary>
    Public Declare Sub SelectChannelA Lib "FTD2JtagSPI.dll" Alias "SelectChannelA" ()
    Public Declare Sub SelectChannelB Lib "FTD2JtagSPI.dll" Alias "SelectChannelB" ()
    ''' <summary>
    ''' Set_Dtr and Clr_Dtr form a pair with no arguments, and each returns an Integer.
    ''' </summary>
    Public Declare Function Set_Dtr Lib "FTD2JtagSPI.dll" Alias "Set_Dtr" () As Integer
    Public Declare Function Clr_Dtr Lib "FTD2JtagSPI.dll" Alias "Clr_Dtr" () As Integer
    ''' <summary>
    ''' This takes no arguments and returns nothing to check.
    ''' </summary>
    Public Declare Sub test_APA Lib "FTD2JtagSPI.dll" Alias "test_APA" ()

End Module
