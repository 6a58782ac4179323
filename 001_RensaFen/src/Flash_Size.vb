''' <summary>
''' Builds the list of flash sizes offered for the device picked in Launch_Wizard and keeps the
''' user's choice in step with it. FlashSize_FormLoad reads the chosen family, device part and part
''' number and calls one builder. Each builder refills the shared DeviceOption array with half steps
''' i / 2, loads the combo largest first, and sets the selection from SearchListIndex and
''' Launch_Wizard.NowSelectFlashSize. FlashSize_SettingSave writes the combo's choice back to
''' NowSelectFlashSize. The FlashSize_Confirm2 overloads copy that value, together with the program
''' and data sizes, so the save must run before a confirm for a new choice to be copied.
''' </summary>
Module Flash_Size
    Public Const PN_Label2_Caption As String = "Ordering Part No.: "
    ''' <summary>
    ''' Shared scratch array that every builder redimensions without Preserve, so it only holds the
    ''' list built most recently. Its values are i / 2 as a Double converted to String: 5 / 2 gives
    ''' "2.5" and 6 / 2 gives "3".
    ''' </summary>
    Dim DeviceOption() As String  '設定Flash大小用的型別宣告

    ''' <summary>
    ''' Lists sizes from sSize - 0.5 down to 2.5. lTemp is the last index: for 31.5, (31.5 - 3) * 2
    ''' = 57, so indexes 0 to 57 hold 2.5 to 31 (i from 5 to 62), which is 58 entries.
    ''' </summary>
    Public Sub FlashSize_StepInCombo_A(ByRef Combo As System.Windows.Forms.ComboBox, sSize As Single)
        '小於等於32(Ex:28.5), 依0.5 Step設定
        Dim lTemp As Integer
        Dim i As Integer
        ' Assigning the Single to an Integer rounds to the nearest even value when the result has
        ' a fraction. For example, 16.25 gives 26.5, which becomes 26.
        lTemp = (sSize - 0.5 - 2.5) * 2
        ReDim DeviceOption(lTemp)

        ' i starts at 5, so index 0 holds 2.5, and i - 5 turns i back into a zero-based index.
        For i = 5 To lTemp + 5
            DeviceOption(i - 5) = i / 2
        Next i

        Combo.Items.Clear() 'Flash_Size
        For i = 0 To lTemp
            ' Reading downward from lTemp - i puts the largest size at combo item 0.
            Combo.Items.Add(DeviceOption(lTemp - i))
        Next i
        ' The index comes from SearchListIndex, given the combo and the stored NowSelectFlashSize.
        ' It runs after the items are loaded, so the search sees the new list.
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    ''' <summary>
    ''' Same as variant A, except the top value is sSize itself. For 16, (16 - 2.5) * 2 = 27 gives
    ''' 2.5 to 16 (28 entries). For 8, lTemp is 11 and the list is 8 down to 2.5.
    ''' </summary>
    Public Sub FlashSize_StepInCombo_B(ByRef Combo As System.Windows.Forms.ComboBox, sSize As Single)
        Dim lTemp As Integer
        Dim i As Integer
        lTemp = (sSize - 2.5) * 2
        ReDim DeviceOption(lTemp)

        For i = 5 To lTemp + 5
            DeviceOption(i - 5) = i / 2
        Next i

        Combo.Items.Clear() 'Flash_Size
        For i = 0 To lTemp
            Combo.Items.Add(DeviceOption(lTemp - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    ''' <summary>
    ''' Fixed list of 58 sizes, 31 down to 2.5 in 0.5 steps, the same as FlashSize_StepInCombo_A
    ''' gives for 31.5.
    ''' </summary>
    Public Sub FlashSize_6288FT32(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ReDim DeviceOption(57)
        For i = 5 To 62
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 57
            Combo.Items.Add(DeviceOption(57 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    ''' <summary>
    ''' Same 31-to-2.5 list as FlashSize_6288FT32.
    ''' </summary>
    Public Sub FlashSize_6288Fo32(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ReDim DeviceOption(57)
        For i = 5 To 62
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 57
            Combo.Items.Add(DeviceOption(57 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6388D8
    Public Sub FlashSize_6388FD8(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' Twelve entries, 8 down to 2.5. In every fixed builder, the ReDim bound N must match the
        ' fill loop's end (N + 5) and the read loop's N - i, or an index falls outside the array.
        ReDim DeviceOption(11)
        For i = 5 To 16
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 11
            Combo.Items.Add(DeviceOption(11 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6388D16
    Public Sub FlashSize_6388FD16(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 28 entries, 16 down to 2.5.
        ReDim DeviceOption(27)
        For i = 5 To 32
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 27
            Combo.Items.Add(DeviceOption(27 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6388D96
    Public Sub FlashSize_6388FD96(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 186 entries, 95 down to 2.5.
        ReDim DeviceOption(185)
        For i = 5 To 190
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 185
            Combo.Items.Add(DeviceOption(185 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6388FD32
    Public Sub FlashSize_6388FD32(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 58 entries, 31 down to 2.5, the same list FlashSize_StepInCombo_A gives for 31.5.
        ReDim DeviceOption(57)
        For i = 5 To 62
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 57
            Combo.Items.Add(DeviceOption(57 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6388L32
    Public Sub FlashSize_6388FL32(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' One entry more than the 31-topped builders: 59 entries, 31.5 down to 2.5, since i
        ' reaches 63.
        ReDim DeviceOption(58)
        For i = 5 To 63
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 58
            Combo.Items.Add(DeviceOption(58 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL16E
    Public Sub FlashSize_6688FL16E(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 28 entries, 16 down to 2.5, the same as FlashSize_6388FD16.
        ReDim DeviceOption(27)
        For i = 5 To 32
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 27
            Combo.Items.Add(DeviceOption(27 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL32E
    Public Sub FlashSize_6688FL32E(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 59 entries, 31.5 down to 2.5, the same list as FlashSize_6388FL32.
        ReDim DeviceOption(58)
        For i = 5 To 63
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 58
            Combo.Items.Add(DeviceOption(58 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL16T
    Public Sub FlashSize_6688FL16T(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 28 entries, 16 down to 2.5.
        ReDim DeviceOption(27)
        For i = 5 To 32
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 27
            Combo.Items.Add(DeviceOption(27 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688BT32T
    Public Sub FlashSize_6688BT32T(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 58 entries, 31 down to 2.5.
        ReDim DeviceOption(57)
        For i = 5 To 62
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 57
            Combo.Items.Add(DeviceOption(57 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL32T
    Public Sub FlashSize_6688FL32T(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 58 entries, 31 down to 2.5.
        ReDim DeviceOption(57)
        For i = 5 To 62
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 57
            Combo.Items.Add(DeviceOption(57 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL16C
    Public Sub FlashSize_6688FL16C(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' The loop starts at i = 2, so the smallest size is 1 rather than 2.5, and the index
        ' offset is i - 2 to match. This gives 31 entries, 16 down to 1.
        ReDim DeviceOption(30)
        For i = 2 To 32
            DeviceOption(i - 2) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 30
            Combo.Items.Add(DeviceOption(30 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL32C
    Public Sub FlashSize_6688FL32C(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' Also starts at i = 2: 63 entries, 32 down to 1.
        ReDim DeviceOption(62)
        For i = 2 To 64
            DeviceOption(i - 2) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 62
            Combo.Items.Add(DeviceOption(62 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL96E
    Public Sub FlashSize_6688FL96E(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 186 entries, 95 down to 2.5, the same as FlashSize_6388FD96.
        ReDim DeviceOption(185)
        For i = 5 To 190
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 185
            Combo.Items.Add(DeviceOption(185 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL64X
    Public Sub FlashSize_6688FL64X(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 124 entries, 64 down to 2.5.
        ReDim DeviceOption(123)
        For i = 5 To 128
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 123
            Combo.Items.Add(DeviceOption(123 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    '6688FL48X
    Public Sub FlashSize_6688FL48X(ByRef Combo As System.Windows.Forms.ComboBox)
        Dim i As Integer
        ' 92 entries, 48 down to 2.5.
        ReDim DeviceOption(91)
        For i = 5 To 96
            DeviceOption(i - 5) = i / 2
        Next i
        Combo.Items.Clear() 'Flash_Size
        For i = 0 To 91
            Combo.Items.Add(DeviceOption(91 - i))
        Next i
        Combo.SelectedIndex = SearchListIndex(Combo, Launch_Wizard.NowSelectFlashSize)
    End Sub

    Public Sub FlashSize_FormLoad(ByRef Combo As System.Windows.Forms.ComboBox, ByRef Command2 As System.Windows.Forms.Button)
        Dim Device As String
        Dim DevicePart As String
        Dim Device2 As String

        ' Dispatch matches the exact strings of family, device part and part number. A combination
        ' with no matching Case leaves the combo's existing items and selection unchanged.
        Device = Launch_Wizard.NowSelectWhichFamily
        DevicePart = Launch_Wizard.NowSelectWhichDevice
        Device2 = Launch_Wizard.NowSelectWhichPartNo2

        Select Case Device              ' DC6288 Series
            Case "DC6288"
                Select Case DevicePart
                    Case "DC6288FT"
                        Select Case Device2
                            Case "DC6288FT32"
                                ' Parts with 32 in the name go through StepInCombo_A with 31.5, so
                                ' the list tops out at 31. The 16 and 8 parts use StepInCombo_B,
                                ' so the list tops out at the size itself.
                                Call FlashSize_StepInCombo_A(Combo, 31.5)
                            Case "DC6288FT16"
                                Call FlashSize_StepInCombo_B(Combo, 16)
                            Case "DC6288FT8"
                                Call FlashSize_StepInCombo_B(Combo, 8)
                        End Select
                    Case "DC6288FO"
                        Select Case Device2
                            Case "DC6288FO32(TC_12)"
                                Call FlashSize_StepInCombo_A(Combo, 31.5)
                        End Select
                End Select
            Case "DC6388"                   ' DC6388 Series
                Select Case DevicePart
                    Case "DC6388FL32"
                        Call FlashSize_6388FL32(Combo)
                    Case "DC6388FD"
                        Select Case Device2
                            Case "DC6388FD96A4(TC_10)", "DC6388FD96D4(TC_10)"
                                Call FlashSize_6388FD96(Combo)
                            Case "DC6388FD32A4", "DC6388FD32D4"
                                Call FlashSize_6388FD32(Combo)
                            Case "DC6388FD16T4/A4", "DC6388FD16D4"
                                Call FlashSize_6388FD16(Combo)
                            Case "DC6388FD8T4/A4"
                                Call FlashSize_6388FD8(Combo)
                        End Select
                End Select
            Case "DC6688"                   ' DC6688 Series
                Select Case DevicePart
                    Case "DC6688BT"
                        Select Case Device2
                            Case "DC6688BT96UZ"
                                ' Part numbers with 96, 64 and 48 in the name, across the BT, FLP,
                                ' FLT, FLE and FLX groups, share the FL96E, FL64X and FL48X
                                ' builders.
                                Call FlashSize_6688FL96E(Combo)
                            Case "DC6688BT32UL"
                                Call FlashSize_6688BT32T(Combo)
                        End Select
                    Case "DC6688FLP"
                        Select Case Device2
                            Case "DC6688FL96P(TC_A4)"
                                Call FlashSize_6688FL96E(Combo)
                            Case "DC6688FL64P"
                                Call FlashSize_6688FL64X(Combo)
                            Case "DC6688FL48P"
                                Call FlashSize_6688FL48X(Combo)
                        End Select
                    Case "DC6688FLT"
                        Select Case Device2
                            Case "DC6688FL96TE/TET", "DC6688FL96TT/TH", "DC6688FL96TH4"
                                Call FlashSize_6688FL96E(Combo)
                            Case "DC6688FL64TE/TET", "DC6688FL64TT/TH"
                                Call FlashSize_6688FL64X(Combo)
                            Case "DC6688FL48T/TT"
                                Call FlashSize_6688FL48X(Combo)
                            Case "DC6688FL32TH6(ES_B6)", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC"
                                Call FlashSize_6688FL32T(Combo)
                            Case "DC6688FL16TT", "DC6688FL16TK/TV"
                                Call FlashSize_6688FL16T(Combo)
                        End Select
                    Case "DC6688FLE"
                        Select Case Device2
                            Case "DC6688FL96E/ET"
                                Call FlashSize_6688FL96E(Combo)
                            Case "DC6688FL64E/ET/EE/EET"
                                Call FlashSize_6688FL64X(Combo)
                            Case "DC6688FL48E/ET"
                                Call FlashSize_6688FL48X(Combo)
                            Case "DC6688FL32E/ET"
                                Call FlashSize_6688FL32E(Combo)
                            Case "DC6688FL16E/ET"
                        End Select
                    Case "DC6688FLX"
                        Select Case Device2
                            Case "DC6688FL64X/XE"
                                Call FlashSize_6688FL64X(Combo)
                            Case "DC6688FL48X"
                                Call FlashSize_6688FL48X(Combo)
                        End Select
                End Select
        End Select

        ' With no selection, SelectedItem is Nothing, and VB's late-bound comparison treats that
        ' as "". Command2 therefore stays disabled until a size is selected.
        If Combo.SelectedItem = "" Then
            Command2.Enabled = False
        Else
            Command2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the wizard's current flash, program and data sizes into the eFlashSize part of the
    ''' given profile.
    ''' </summary>
    Public Sub FlashSize_Confirm2(ByRef Profile As ProjectProfile)
        Profile.eFlashSize.eSelectFlashSize = Launch_Wizard.NowSelectFlashSize
        Profile.eFlashSize.eProgSize = Launch_Wizard.NowProgSize
        Profile.eFlashSize.eDataSize = Launch_Wizard.NowDataSize
    End Sub

    ''' <summary>
    ''' Copies the same three wizard values into SelectFlashSize, ProgSize and DataSize instead of
    ''' into a profile.
    ''' </summary>
    Public Sub FlashSize_Confirm2()
        SelectFlashSize = Launch_Wizard.NowSelectFlashSize
        ProgSize = Launch_Wizard.NowProgSize
        DataSize = Launch_Wizard.NowDataSize
    End Sub

    Public Sub FlashSize_SettingSave(ByRef Combo As System.Windows.Forms.ComboBox)
        ' Stores the selected item as the value the builders later pass to SearchListIndex and the
        ' FlashSize_Confirm2 methods copy.
        Launch_Wizard.NowSelectFlashSize = Combo.SelectedItem
    End Sub

End Module
