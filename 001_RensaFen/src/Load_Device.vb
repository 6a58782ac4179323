Option Explicit On

Module Load_Device

    ''' <summary>
    ''' Rows hold the name in column 0; column 2 flags EMT mode and column 1 all other modes. Only
    ''' "1" adds a row, and the combo is not cleared first.
    ''' </summary>
    Public Sub Make_DeviceList(ByVal List(,) As String, ByRef Combo As System.Windows.Forms.ComboBox)
        Dim k As Integer
        For k = 0 To List.GetUpperBound(0)
            If UI_Mode(0) = "/EMT" Then
                ' EMT Function over ISP
                If List(k, 2) = "1" Then
                    Combo.Items.Add(List(k, 0))
                End If
            Else
                If List(k, 1) = "1" Then
                    Combo.Items.Add(List(k, 0))
                End If
            End If
        Next
    End Sub


    Public Sub LoadDevice_Confirm2(ByRef Profile As ProjectProfile)
        Profile.eSelectWhichDevice = NowSelectWhichDevice '2014/01/07 add
        Profile.eFile.eSelectedFileNameProgram = ""
        Profile.eFile.eSelectedFileNameData = ""
        Profile.eFile.eUpdateFileNameProgram = False
        Profile.eFile.eUpdateFileNameData = False
    End Sub

    Public Sub LoadDevice_Confirm2()
        SelectWhichDevice = NowSelectWhichDevice '2014/01/07 add
        SelectedFileNameProgram = ""
        SelectedFileNameData = ""
        UpdateFileNameProgram = False
        UpdateFileNameData = False
    End Sub

    Public Sub SelectDevice_Command2(ByRef Combo As System.Windows.Forms.ComboBox, ByRef Command2 As System.Windows.Forms.Button)
        ' This only enables the button, so clearing the selection later leaves it enabled.
        If Combo.SelectedIndex <> -1 Then
            Command2.Enabled = True
        End If
    End Sub

    Public Sub LoadDevice_SettingSave(ByRef Combo As System.Windows.Forms.ComboBox)
        ' With nothing selected, CStr of Nothing stores an empty string.
        NowSelectWhichDevice = CStr(Combo.SelectedItem)
    End Sub

    Public Sub InitialOtherSteps2()
        ' Must run before LoadDevice_Confirm2, which copies NowSelectWhichDevice into
        ' SelectWhichDevice and would make these always equal.
        If NowSelectWhichDevice <> SelectWhichDevice Then ' start to connect different device (Device has been changed)
            Call InitialPartNo()
        Else
        End If
    End Sub

    ''' <summary>
    ''' The step after the part number and flash size: the program and data sizes (in 16-byte units)
    ''' that the file checks and loads read, then the expected checksums for files not chosen.
    ''' Callers run it only once the flash size is set, which SelectSize and InitialChecksum parse.
    ''' </summary>
    Public Sub InitialOtherSteps3()
        Dim FlashSizeA() As Integer = SelectSize(NowSelectWhichFamily, NowSelectWhichDevice, NowSelectWhichPartNo2, NowSelectFlashSize)
        NowProgSize = FlashSizeA(1)
        NowDataSize = FlashSizeA(2)
        Call InitialChecksum()
    End Sub

    Public Sub LoadDeviceNo(ByRef Dev_CBB As System.Windows.Forms.ComboBox)
        Dev_CBB.SelectedIndex = SearchListIndex(Dev_CBB, Tot_Dev)
    End Sub


End Module
