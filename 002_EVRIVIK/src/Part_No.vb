''' <summary>
''' Fills a ComboBox with the fixed part-number variants of the device named by the globals
''' NowSelectWhichFamily and NowSelectWhichDevice, and picks a default part number for that device.
''' InitialPartNo writes the default into the global NowSelectWhichPartNo2. PartNo_FormLoad then
''' dispatches on the same two globals to one filler routine. Each filler rebuilds the list and
''' selects the entry found by SearchListIndex for NowSelectWhichPartNo2. Each default set here is
''' one of the strings its device's filler adds, so calling InitialPartNo first gives that search a
''' listed entry to look for.
''' </summary>
Module Part_No

    Public Const PN_Label2_Caption2 As String = "*Package type not shown"

#Region "備料用"
    ''' <summary>
    ''' Every filler here follows the same three steps: clear the list so a repeated call does not
    ''' append a second copy, add that device's variants in display order, then set the selection
    ''' from NowSelectWhichPartNo2. The selected index depends on the order of the Add calls, so
    ''' reordering entries moves the index that matches a given text.
    ''' </summary>
    Public Sub PartNo_6288FT(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6288FT32")
        Combo.Items.Add("DC6288FT16")
        Combo.Items.Add("DC6288FT8")


        ' Runs only after all entries are added, so the search sees the complete list. Assigning
        ' SelectedIndex on a WinForms ComboBox raises its SelectedIndexChanged event.
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688BT96U(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688BT96UZ")
        Combo.Items.Add("DC6688BT32UL")


        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F2SPN(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SPN(ES_AE)")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F2STR(ByRef Combo As ComboBox)
        Combo.Items.Clear()

        Combo.Items.Add("DC6688F2STR/TK")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6388FD(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6388FD32D4")
        Combo.Items.Add("DC6388FD32A4")
        Combo.Items.Add("DC6388FD16D4")
        ' A slash-joined entry is a single list item covering several suffixes, so a part number
        ' must equal the whole text to be matched, not just one suffix.
        Combo.Items.Add("DC6388FD16T4/A4")
        Combo.Items.Add("DC6388FD8T4/A4")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F2SE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SENP")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FST(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F30ST/STT/STE")
        Combo.Items.Add("DC6688F16ETK/TV")
        Combo.Items.Add("DC6688F16ST/STT")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F2SER(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SER/ERD")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FSE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F62SE/SER/SEE")
        Combo.Items.Add("DC6688F30SE/SET/SEE")
        Combo.Items.Add("DC6688F16SEEE")
        Combo.Items.Add("DC6688F16SE/SET")
        Combo.Items.Add("DC6688F8SE/SET")
        Combo.Items.Add("DC6688F4SE/SET")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FL32E(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL32E/ET")
        Combo.Items.Add("DC6688FL16E/ET")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FL96T(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL96TE/TET")
        Combo.Items.Add("DC6688FL96TH4")
        Combo.Items.Add("DC6688FL96TT/TH")
        Combo.Items.Add("DC6688FL64TT/TH")
        Combo.Items.Add("DC6688FL32TT")
        Combo.Items.Add("DC6688FL32TH")
        Combo.Items.Add("DC6688FL32TC")
        Combo.Items.Add("DC6688FL16TK/TV")
        Combo.Items.Add("DC6688FL16TT")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FL96E(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL96E/ET")
        Combo.Items.Add("DC6688FL64E/ET/EE/EET")
        Combo.Items.Add("DC6688FL32E/ET")
        Combo.Items.Add("DC6688FL16E/ET")

        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F4SE(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F4SET/F4SEET")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F2SC(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F2SCN/F2SCNP")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FSB(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F30SB/SBT/SBE")
        Combo.Items.Add("DC6688F24SB/SBT")
        Combo.Items.Add("DC6688F16SB/SBT")
        Combo.Items.Add("DC6688F8SB/SBT")
        Combo.Items.Add("DC6688F4SB/SBT")
        Combo.Items.Add("DC6688F2SB/SBT")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F62SX(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F62SX/SXR/SXE")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FLB(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL32B")
        Combo.Items.Add("DC6688FL16B/FL16BT")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688FL64X(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688FL64X/XE")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6088F5(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        ' These entries contain a space and a parenthesis, and the default set in InitialPartNo
        ' must reproduce that text exactly to be found.
        Combo.Items.Add("DC6088F5 (32KB)")
        Combo.Items.Add("DC6088F5 (16KB)")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub

    Public Sub PartNo_6688F05S(ByRef Combo As ComboBox)
        Combo.Items.Clear()
        Combo.Items.Add("DC6688F05S/SN/SP")
        Combo.SelectedIndex = SearchListIndex(Combo, NowSelectWhichPartNo2)
    End Sub
#End Region

    ''' <summary>
    ''' Picks the filler by family first, then by device. Example: family "DC6688" with device
    ''' "DC6688FLT" calls PartNo_6688FL96T, which lists nine variants and selects the one matching
    ''' NowSelectWhichPartNo2. If neither level matches, nothing is called, and the combo keeps
    ''' whatever items and selection it already had.
    ''' </summary>
    Public Sub PartNo_FormLoad(ByRef Combo As ComboBox)
        Dim DeviceID As String
        DeviceID = NowSelectWhichFamily

        Select Case DeviceID
            Case "DC6288"
                Select Case NowSelectWhichDevice 'DC6288
                    Case "DC6288FT"
                        PartNo_6288FT(Combo)
                End Select
            Case "DC6388"
                Select Case NowSelectWhichDevice 'DC6388
                    Case "DC6388FD"
                        PartNo_6388FD(Combo)
                End Select

            Case "DC6688"
                Select Case NowSelectWhichDevice 'DC6688
                    ' The device keys here do not always equal the filler names, e.g. "DC6688BT"
                    ' fills from PartNo_6688BT96U and "DC6688F2SEN" from PartNo_6688F2SE, so the
                    ' Case strings, not the routine names, decide the mapping.
                    Case "DC6688BT"
                        PartNo_6688BT96U(Combo)
                    Case "DC6688F2SPN"
                        PartNo_6688F2SPN(Combo)
                    Case "DC6688F2STR"
                        PartNo_6688F2STR(Combo)
                    Case "DC6688F2SEN"
                        PartNo_6688F2SE(Combo)
                    Case "DC6688FST"
                        PartNo_6688FST(Combo)
                    Case "DC6688F2SER"
                        PartNo_6688F2SER(Combo)
                    Case "DC6688FSE"
                        PartNo_6688FSE(Combo)
                    ' The short keys "DC6688FLT" and "DC6688FLE" select the 96-size lists, which
                    ' also contain the 64, 32 and 16 variants of the same series.
                    Case "DC6688FLT"
                        PartNo_6688FL96T(Combo)
                    Case "DC6688FLE"
                        PartNo_6688FL96E(Combo)
                    Case "DC6688F2SCN"
                        PartNo_6688F2SC(Combo)
                    Case "DC6688FSB"
                        PartNo_6688FSB(Combo)
                    Case "DC6688FSX"
                        PartNo_6688F62SX(Combo)
                    Case "DC6688FLX"
                        PartNo_6688FL64X(Combo)
                    Case "DC6688FLB"
                        PartNo_6688FLB(Combo)
                    Case "DC6688F05S"
                        PartNo_6688F05S(Combo)

                End Select
            Case "DC6088"
                Select Case NowSelectWhichDevice 'DC6088
                    Case "DC6088F5"
                        PartNo_6088F5(Combo)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Sets NowSelectWhichPartNo2 to a default variant for the current family and device, using the
    ''' same nested Select as PartNo_FormLoad. The default is not always the first list entry: for
    ''' "DC6388FD" it is "DC6388FD32A4", the second of five items, and for "DC6688FLT" it is
    ''' "DC6688FL96TT/TH", the third of nine. A device with no Case here leaves
    ''' NowSelectWhichPartNo2 at its previous value, so a later fill selects by whatever part number
    ''' was last set.
    ''' </summary>
    Public Sub InitialPartNo()
        Dim DeviceID As String
        DeviceID = NowSelectWhichFamily
        Select Case DeviceID
            Case "DC6288"
                Select Case NowSelectWhichDevice 'DC6288
                    Case "DC6288FT"
                        ' Each string assigned in this routine must match a filler's Add text
                        ' character for character, because the selection is found by text.
                        NowSelectWhichPartNo2 = "DC6288FT32"
                End Select
            Case "DC6388"
                Select Case NowSelectWhichDevice 'DC6388
                    Case "DC6388FD"
                        NowSelectWhichPartNo2 = "DC6388FD32A4"
                End Select

            Case "DC6688"
                Select Case NowSelectWhichDevice 'DC6688
                    Case "DC6688BT"
                        NowSelectWhichPartNo2 = "DC6688BT96UZ"
                    Case "DC6688FSE"
                        NowSelectWhichPartNo2 = "DC6688F30SE/SET/SEE"
                    ' "DC6688FL32E" and "DC6688F4SE" get their own defaults here, matching the
                    ' first entries added by PartNo_6688FL32E and PartNo_6688F4SE.
                    Case "DC6688FL32E"
                        NowSelectWhichPartNo2 = "DC6688FL32E/ET"
                    Case "DC6688FLT"
                        NowSelectWhichPartNo2 = "DC6688FL96TT/TH"
                    Case "DC6688FLE"
                        NowSelectWhichPartNo2 = "DC6688FL96E/ET"
                    Case "DC6688F4SE"
                        NowSelectWhichPartNo2 = "DC6688F4SET/F4SEET"
                    Case "DC6688FLX"
                        NowSelectWhichPartNo2 = "DC6688FL64X/XE"
                    Case "DC6688FSX"
                        NowSelectWhichPartNo2 = "DC6688F62SX/SXR/SXE"
                    Case "DC6688FSB"
                        ' Picks the 24 variant, the second of six entries in PartNo_6688FSB,
                        ' rather than the first-listed 30 variant.
                        NowSelectWhichPartNo2 = "DC6688F24SB/SBT"
                    Case "DC6688F2SCN"
                        NowSelectWhichPartNo2 = "DC6688F2SCN/F2SCNP"
                    Case "DC6688FLB"
                        NowSelectWhichPartNo2 = "DC6688FL32B"
                    Case "DC6688F05S"
                        NowSelectWhichPartNo2 = "DC6688F05S/SN/SP"

                End Select
            Case "DC6088"
                Select Case NowSelectWhichDevice 'DC6088
                    Case "DC6088F5"
                        ' Selects the 32KB entry, the first of the two added by PartNo_6088F5,
                        ' including its space before the parenthesis.
                        NowSelectWhichPartNo2 = "DC6088F5 (32KB)"
                End Select
        End Select
    End Sub

End Module
