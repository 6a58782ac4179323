' Works out which in-system-programming boards the user may pick for the selected chip, and turns
' the chosen board into download and buffer sizes. EnableISP_BOARD sets the nine board flags
' together. ISPBoard_FormLoad filters those flags by family, device and package into a combo box,
' InitialTargetISPBoard picks a default into NowMSG_ISPBoard, and ISPBoard_SettingSave writes the
' user's pick back into it. The two ISPBoard_Confirm3 overloads then read that board name and look
' up the board's description and serial; one stores the name in a ProjectProfile and the other in
' module-level settings. Both size the download and buffers for the chip and board. Board names
' are matched as exact display strings in all these methods, so renaming a board in one place
' means renaming it everywhere.
Imports RensaFen.Public1
Imports RensaFen.Public2
Imports RensaFen.Chip_Board
Imports RensaFen.Launch_Wizard
Imports RensaFen.SelectOscFrequency

Module ISP_Board
    ' One flag for each board EnableISP_BOARD can offer.
    Public ISPBOARD_DC6688SLP_USB_V3_3, ISPBOARD_DC6688EDP_USB_V3_0, ISPBOARD_FT2232D_TEST_V1_0 As Boolean
    Public ISPBOARD_DC6688EDP_USB_V2, ISPBOARD_DC6688SLP_USB_V3_2_Dalrodex, ISPBOARD_DC6688SLP_USB_V3_2 As Boolean
    Public ISPBOARD_DC6688SLP_USB_V3_1, ISPBOARD_DC6688SLP_USB_V3, ISPBOARD_DC6688SLP_USB_V2 As Boolean

    ''' <summary>
    ''' Sets every board flag to one shared value: all True when D2XXDLL_ready is 0, and all False
    ''' for any other value. No board is checked on its own, so after this call either every board
    ''' can be offered or none can. With all flags off, ISPBoard_FormLoad yields an empty combo and
    ''' InitialTargetISPBoard leaves NowMSG_ISPBoard as it was. Call this before those two methods,
    ''' because they only read the flags.
    ''' </summary>
    Sub EnableISP_BOARD()
        If D2XXDLL_ready = 0 Then
            ISPBOARD_DC6688SLP_USB_V3_3 = True
            ISPBOARD_DC6688EDP_USB_V3_0 = True
            ISPBOARD_FT2232D_TEST_V1_0 = True
            ISPBOARD_DC6688EDP_USB_V2 = True
            ISPBOARD_DC6688SLP_USB_V3_2_Dalrodex = True
            ISPBOARD_DC6688SLP_USB_V3_2 = True
            ISPBOARD_DC6688SLP_USB_V3_1 = True
            ISPBOARD_DC6688SLP_USB_V3 = True
            ISPBOARD_DC6688SLP_USB_V2 = True
        Else
            ISPBOARD_DC6688SLP_USB_V3_3 = False
            ISPBOARD_DC6688EDP_USB_V3_0 = False
            ISPBOARD_FT2232D_TEST_V1_0 = False
            ISPBOARD_DC6688EDP_USB_V2 = False
            ISPBOARD_DC6688SLP_USB_V3_2_Dalrodex = False
            ISPBOARD_DC6688SLP_USB_V3_2 = False
            ISPBOARD_DC6688SLP_USB_V3_1 = False
            ISPBOARD_DC6688SLP_USB_V3 = False
            ISPBOARD_DC6688SLP_USB_V2 = False
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the board combo for one family, device and package, then selects an entry. In every
    ''' branch the enabled SLP boards come first from the newest revision down, then DCT-EDP Rev3.0
    ''' and EDP Rev2.0, then the FT2232D test board where that device offers them. A family, device
    ''' or package that no branch names leaves the combo empty. The three strings are passed ByRef
    ''' but are only read. The display names added here are the exact strings that ISPBoard_Confirm3
    ''' and InitialTargetISPBoard compare against.
    ''' </summary>
    Sub ISPBoard_FormLoad(ByRef NowSelectWhichFamily As String, ByRef NowSelectWhichDevice As String, ByRef NowSelectWhichPatekageForDC6688FST As String, ByRef Combo As ComboBox)
        ' Clearing first means entries from a previously selected chip never carry over; the combo
        ' then holds only what this call adds.
        Combo.Items.Clear()
        ' The family is tested first, then the device. The package string is consulted only for
        ' DC6688BT, DC6688FST and DC6688FLT; for every other device its value has no effect.
        If NowSelectWhichFamily = "DC6288" Then
            ' DC6288FT offers the three newest SLP boards, both EDP boards and the FT2232D test
            ' board, but not SLP Rev3.0 or Rev2.0. With every flag on, that is six entries.
            If NowSelectWhichDevice = "DC6288FT" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                    Combo.Items.Add("DCT-EDP Rev3.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
                If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                    Combo.Items.Add("FT2232D TEST Rev1.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6288FO" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            End If
        ElseIf NowSelectWhichFamily = "DC6388" Then
            ' DC6388F30 and DC6388FL32 get all five SLP revisions, Rev3.3 down to Rev2.0, plus EDP
            ' Rev2.0. They never get DCT-EDP Rev3.0 or the FT2232D test board.
            If NowSelectWhichDevice = "DC6388F30" Or NowSelectWhichDevice = "DC6388FL32" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6388FD" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            End If
        ElseIf NowSelectWhichFamily = "DC6688" Then
            If NowSelectWhichDevice = "DC6688BT" Then
                ' DC6688BT shows boards only for the DC6688BT96UZ and DC6688BT32UL packages. Any
                ' other package string leaves the combo empty, and SearchListIndex below then
                ' works on an empty list.
                If NowSelectWhichPatekageForDC6688FST = "DC6688BT96UZ" Or NowSelectWhichPatekageForDC6688FST = "DC6688BT32UL" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                        Combo.Items.Add("DCT-EDP Rev3.0")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V2 = True Then
                        Combo.Items.Add("DC6688EDP-USB Rev2.0")
                    End If
                    If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                        Combo.Items.Add("FT2232D TEST Rev1.0")
                    End If
                End If
            ElseIf NowSelectWhichDevice = "DC6688F2STR" Or NowSelectWhichDevice = "DC6688F2SPN" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6688FST" Then
                ' DC6688FST splits by package. DC6688F4STY adds SLP Rev3.0 but gets no DCT-EDP or
                ' test board. The three F30/F16 packages get DCT-EDP Rev3.0 and the FT2232D board
                ' instead of SLP Rev3.0. A package outside these four leaves the combo empty.
                If NowSelectWhichPatekageForDC6688FST = "DC6688F4STY" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.0")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V2 = True Then
                        Combo.Items.Add("DC6688EDP-USB Rev2.0")
                    End If
                ElseIf NowSelectWhichPatekageForDC6688FST = "DC6688F30ST/STT/STE" Or NowSelectWhichPatekageForDC6688FST = "DC6688F16ST/STT" Or NowSelectWhichPatekageForDC6688FST = "DC6688F16ETK/TV" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                        Combo.Items.Add("DCT-EDP Rev3.0")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V2 = True Then
                        Combo.Items.Add("DC6688EDP-USB Rev2.0")
                    End If
                    If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                        Combo.Items.Add("FT2232D TEST Rev1.0")
                    End If
                End If
            ElseIf NowSelectWhichDevice = "DC6688FLT" Then
                ' For DC6688FLT the package decides the list. The ES_B6 package allows only SLP
                ' Rev3.3, Rev3.2 and Rev3.1. The TE/TET packages allow all five SLP revisions and
                ' EDP Rev2.0. The eight packages in the last list get DCT-EDP Rev3.0, EDP Rev2.0
                ' and the FT2232D board in place of the two oldest SLP revisions.
                If NowSelectWhichPatekageForDC6688FST = "DC6688FL32TH6(ES_B6)" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                ElseIf NowSelectWhichPatekageForDC6688FST = "DC6688FL96TE/TET" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL64TE/TET" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.0")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev2.0")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V2 = True Then
                        Combo.Items.Add("DC6688EDP-USB Rev2.0")
                    End If
                ElseIf NowSelectWhichPatekageForDC6688FST = "DC6688FL96TH4" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL96TT/TH" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL64TT/TH" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL32TH" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL32TT" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL32TC" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL16TT" Or NowSelectWhichPatekageForDC6688FST = "DC6688FL16TK/TV" Then
                    If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                        Combo.Items.Add("DCT-SLP Rev3.3")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.2")
                    End If
                    If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                        Combo.Items.Add("DC6688SLP-USB Rev3.1")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                        Combo.Items.Add("DCT-EDP Rev3.0")
                    End If
                    If ISPBOARD_DC6688EDP_USB_V2 = True Then
                        Combo.Items.Add("DC6688EDP-USB Rev2.0")
                    End If
                    If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                        Combo.Items.Add("FT2232D TEST Rev1.0")
                    End If
                End If
            ElseIf NowSelectWhichDevice = "DC6688FSX" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                    Combo.Items.Add("DCT-EDP Rev3.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
                If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                    Combo.Items.Add("FT2232D TEST Rev1.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6688FLP" Or NowSelectWhichDevice = "DC6688F2SER" Or NowSelectWhichDevice = "DC6688F2T" Or NowSelectWhichDevice = "DC6688FSE" Or NowSelectWhichDevice = "DC6688FLE" Or NowSelectWhichDevice = "DC6688FLX" Or NowSelectWhichDevice = "DC6688FSB" Or NowSelectWhichDevice = "DC6688FLB" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6688F4SE" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6688F2SEN" Or NowSelectWhichDevice = "DC6688F2SCN" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    Combo.Items.Add("DCT-SLP Rev3.3")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.2")
                End If
                If ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.1")
                End If
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
                If ISPBOARD_DC6688EDP_USB_V3_0 = True Then
                    Combo.Items.Add("DCT-EDP Rev3.0")
                End If
                If ISPBOARD_FT2232D_TEST_V1_0 = True Then
                    Combo.Items.Add("FT2232D TEST Rev1.0")
                End If
            ElseIf NowSelectWhichDevice = "DC6688F05S" Then
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev3.0")
                End If
                If ISPBOARD_DC6688SLP_USB_V2 = True Then
                    Combo.Items.Add("DC6688SLP-USB Rev2.0")
                End If
            End If
        ElseIf NowSelectWhichFamily = "DC6088" Then
            ' DC6088F5 has a single possible board, so with flags on its combo holds exactly one
            ' entry.
            If NowSelectWhichDevice = "DC6088F5" Then
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    Combo.Items.Add("DC6688EDP-USB Rev2.0")
                End If
            End If
        End If
        ' The selection is looked up from NowMSG_ISPBoard with SearchListIndex instead of
        ' defaulting to the first entry. This ties the visible choice to the value that
        ' ISPBoard_SettingSave and InitialTargetISPBoard maintain.
        Combo.SelectedIndex = SearchListIndex(Combo, NowMSG_ISPBoard)
    End Sub
    ''' <summary>
    ''' Finds BoardName in column 2 of BD_ID2 and copies that row's columns 0, 1, 2 and 3 into
    ''' eDescription, eSerial, eSLP and eSubID. The scan stops at the first row whose column 2 is
    ''' Nothing, so the table must end with such a row. When no row matches, only eSLP changes, to
    ''' "Board Name Error". eDescription, eSerial and eSubID then keep whatever the caller passed
    ''' in.
    ''' </summary>
    Sub Board_ID_LKT_B(ByVal BoardName As String, ByRef ProgrID As Board_USB_ID)
        Dim i As Integer

        i = 0
        ' A row whose column 2 is Nothing ends the table, and rows after it are never examined.
        ' For example, with two named rows and the end row at index 2, a name found in neither
        ' stops the loop with i = 2.
        While BD_ID2(i)(2) <> Nothing
            If BD_ID2(i)(2) = BoardName Then
                ProgrID.eDescription = BD_ID2(i)(0)
                ProgrID.eSerial = BD_ID2(i)(1)
                ProgrID.eSLP = BD_ID2(i)(2)
                ProgrID.eSubID = BD_ID2(i)(3)
                ' Exit While leaves i on the matched row, and the check after the loop relies on
                ' that.
                Exit While
            End If
            i = i + 1
        End While
        ' This can only be true when the loop reached the end row without a match. A matched row
        ' already passed the loop's Nothing test, so its column 2 is not Nothing.
        If BD_ID2(i)(2) = Nothing Then
            ProgrID.eSLP = "Board Name Error"
        End If
    End Sub
    ''' <summary>
    ''' Looks BoardName up in column 2 of BD_ID, a separate table from BD_ID2. It writes only
    ''' columns 0 and 1, into the module-level B_Description and B_Serial. The only way out of the
    ''' loop is a matching row, so callers must pass a name present in BD_ID. Both ISPBoard_Confirm3
    ''' overloads pass the current NowMSG_ISPBoard.
    ''' </summary>
    Sub Board_ID_LKT(ByVal BoardName As String)
        Dim i As Integer
        i = 0
        While True
            If BD_ID(i)(2) = BoardName Then
                B_Description = BD_ID(i)(0)
                B_Serial = BD_ID(i)(1)
                Exit While
            End If
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Commits the current board choice into Profile and prepares the sizes for it. Family, device
    ''' and second part number come from Profile, while the board name comes from NowMSG_ISPBoard.
    ''' Each handled branch calls SPIProg_DownloadSize1 with the profile's flash sizes; for SLP
    ''' boards it then calls SLProg_DownloadSize1 or SLProg_DownloadSize2, and finally
    ''' InitialBufferAndFile. A family outside the four named ones only stores the board name and
    ''' sets B_Description and B_Serial.
    ''' </summary>
    Sub ISPBoard_Confirm3(ByRef Profile As ProjectProfile)
        ' This copy is done before anything else, so NowMS, read back from the profile a few lines
        ' down, is the board the user has now chosen.
        Profile.eMSG_ISPBoard = NowMSG_ISPBoard
        Dim NowPF As String
        Dim NowDV As String
        Dim NowP2 As String
        Dim NowMS As String
        ' These values come from the profile, not from the NowSelectWhichFamily and
        ' NowSelectWhichDevice globals that InitialTargetISPBoard reads. The profile must already
        ' hold the chip it is being confirmed for.
        NowPF = Profile.eSelectWhichFamily
        NowDV = Profile.eSelectWhichDevice
        NowP2 = Profile.eSelectWhichPartNo2
        NowMS = Profile.eMSG_ISPBoard
        ' A special programmer ID with a filled-in description (/SLPPI, /SLPPV) takes precedence:
        ' B_Description and B_Serial are taken from it instead of the table. An empty
        ' description means the values come from the board name.
        If SpecialProgrID.eDescription = "" Then
            Board_ID_LKT(Profile.eMSG_ISPBoard)
        Else
            B_Description = SpecialProgrID.eDescription
            B_Serial = SpecialProgrID.eSerial
        End If
        ' DC6288 and DC6388 pass the profile's flash sizes unchanged. SLP boards get a total of
        ' SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, while every other handled board
        ' uses SPIBoardProgramSize + SPIBoardDataSize. The last argument of InitialBufferAndFile
        ' is 16 in every call in this module.
        If NowPF = "DC6288" Then
            SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
            ' The five SLP display names are tested together here and in every later branch. A new
            ' SLP revision has to be added to each of these tests, to both overloads and to
            ' ISPBoard_FormLoad.
            If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                SLProg_DownloadSize1()
                ' SLProg_DownloadSize1 runs just before this line, so the three SLBoard sizes are
                ' read only after it has run. The SPI sizes are read after SPIProg_DownloadSize1
                ' above.
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
            ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                ' EDP Rev2.0 gets no SL sizing call. Its total is the SPI program size plus the
                ' data size; for example, 8192 and 1024 give 9216.
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
            ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                ' The FT2232D test board and DCT-EDP Rev3.0 receive the same arguments as EDP
                ' Rev2.0, but through a separate test.
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
            End If
        ElseIf NowPF = "DC6388" Then
            ' DC6388 has no case for DCT-EDP Rev3.0 or the FT2232D board, matching
            ' ISPBoard_FormLoad, which never lists them for this family.
            SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
            If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                SLProg_DownloadSize1()
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
            ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
            End If
        ElseIf NowPF = "DC6688" Then
            ' DC6688 branches by device. For DC6688FST, DC6688FLB and DC6688FLE it also branches
            ' on the second part number, which changes the sizes given to SPIProg_DownloadSize1.
            If NowDV = "DC6688FST" Then
                ' Every DC6688FST part number except DC6688F16ETK/TV takes this branch with the
                ' profile sizes as they are.
                If NowP2 <> "DC6688F16ETK/TV" Then
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                Else
                    ' Only DC6688F16ETK/TV adds 3 to the data size and leaves the program size
                    ' alone. For example, an eDataSize of 256 is passed as 259.
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize + 3)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                End If

            ElseIf NowDV = "DC6688F2SPN" Or NowDV = "DC6688F2STR" Or NowDV = "DC6688F2SER" Or NowDV = "DC6688F2T" Then
                ' These four devices use SLProg_DownloadSize2 instead of SLProg_DownloadSize1 for
                ' SLP boards, but the total passed on is built the same way.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688F4SE" Then
                ' DC6688F4SE sizes buffers only for SLP boards. Any other board name stops after
                ' SPIProg_DownloadSize1, and InitialBufferAndFile is never called.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688FSE" Then
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    ' Both part-number cases call SLProg_DownloadSize1, so for DC6688FSE the part
                    ' number does not change the outcome.
                    If NowP2 = "DC6688F62SE/SER/SEE" Or NowP2 = "DC6688F94SE" Then
                        SLProg_DownloadSize1()
                    Else
                        SLProg_DownloadSize1()
                    End If
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688FLB" Then
                ' The DC6688FL16B/FL16BT part doubles both flash sizes before
                ' SPIProg_DownloadSize1. For example, eProgSize 8192 and eDataSize 512 are passed
                ' as 16384 and 1024.
                If NowP2 = "DC6688FL16B/FL16BT" Then
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize * 2, Profile.eFlashSize.eDataSize * 2)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                ElseIf NowP2 = "DC6688FL32B" Then
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                End If
            ElseIf NowDV = "DC6688F2SEN" Or NowDV = "DC6688F2SCN" Then
                ' DC6688F2SEN and DC6688F2SCN use SLProg_DownloadSize2 for SLP boards and SPI-only
                ' totals for DCT-EDP Rev3.0 and the FT2232D board. These are the boards
                ' ISPBoard_FormLoad offers for these two devices.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)

                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688F05S" Then
                ' Like DC6688F4SE, DC6688F05S has buffers sized only when an SLP board is chosen.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688FSB" Then
                ' DC6688FSB has no part-number split; it always uses the profile sizes and
                ' SLProg_DownloadSize2 for SLP boards.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688FLE" Then
                ' For DC6688FLE, the FL16E/ET part doubles both flash sizes and uses
                ' SLProg_DownloadSize2. Every other FLE part number keeps the profile sizes and
                ' uses SLProg_DownloadSize1.
                If NowP2 = "DC6688FL16E/ET" Then
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize * 2, Profile.eFlashSize.eDataSize * 2)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                Else
                    SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                    End If
                End If
            ElseIf NowDV = "DC6688FLT" Then
                ' DC6688FLT, and the four-device group after it, size buffers for SLP boards and
                ' for all three non-SLP boards.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize1()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            ElseIf NowDV = "DC6688BT" Or NowDV = "DC6688FLP" Or NowDV = "DC6688FSX" Or NowDV = "DC6688FLX" Then
                ' DC6688BT, DC6688FLP, DC6688FSX and DC6688FLX share this branch, so the board
                ' rules for all four change together.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize1()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16, Profile)
                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            End If
        ElseIf NowPF = "DC6088" Then
            If NowDV = "DC6088F5" Then
                ' DC6088F5 sizes buffers only for EDP Rev2.0, the one board ISPBoard_FormLoad
                ' offers for it.
                SPIProg_DownloadSize1(Profile.eFlashSize.eProgSize, Profile.eFlashSize.eDataSize)
                If NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16, Profile)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Follows the same decision tree as the ProjectProfile overload but reads module-level state.
    ''' Family, device, part number and sizes come from SelectWhichFamily, SelectWhichDevice,
    ''' SelectWhichPartNo2, ProgSize and DataSize. The board name goes into MSG_ISPBoard, and
    ''' InitialBufferAndFile is called with four arguments and no profile. A change to the board or
    ''' size rules in one overload has to be made in the other as well.
    ''' </summary>
    Sub ISPBoard_Confirm3()
        ' MSG_ISPBoard is set first, so the name tested below is the current NowMSG_ISPBoard.
        MSG_ISPBoard = NowMSG_ISPBoard
        Dim NowPF As String
        Dim NowDV As String
        Dim NowP2 As String
        Dim NowMS As String
        NowPF = SelectWhichFamily
        NowDV = SelectWhichDevice
        NowP2 = SelectWhichPartNo2
        NowMS = MSG_ISPBoard
        ' A non-empty SpecialProgrID.eDescription overrides the BD_ID lookup here, just as in the
        ' profile overload.
        If SpecialProgrID.eDescription = "" Then
            Board_ID_LKT(MSG_ISPBoard)
        Else
            B_Description = SpecialProgrID.eDescription
            B_Serial = SpecialProgrID.eSerial
        End If
        If NowPF = "DC6288" Then
            ' The sizes passed here are the module-level ProgSize and DataSize, so they must
            ' already describe the selected chip.
            SPIProg_DownloadSize1(ProgSize, DataSize)
            If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                SLProg_DownloadSize1()
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
            ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
            ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
            End If
        ElseIf NowPF = "DC6388" Then
            SPIProg_DownloadSize1(ProgSize, DataSize)
            If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                SLProg_DownloadSize1()
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
            ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
            End If
        ElseIf NowPF = "DC6688" Then
            If NowDV = "DC6688FST" Then
                If NowP2 <> "DC6688F16ETK/TV" Then
                    SPIProg_DownloadSize1(ProgSize, DataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                Else
                    ' The DC6688F16ETK/TV rule again: 3 is added to DataSize only. For example, a
                    ' DataSize of 128 is passed as 131.
                    SPIProg_DownloadSize1(ProgSize, DataSize + 3)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                End If
            ElseIf NowDV = "DC6688F2SPN" Or NowDV = "DC6688F2STR" Or NowDV = "DC6688F2SER" Or NowDV = "DC6688F2T" Then
                ' The same four DC6688 devices as in the profile overload use SLProg_DownloadSize2
                ' for SLP boards.
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            ElseIf NowDV = "DC6688F4SE" Then
                ' DC6688F4SE again has buffers sized only for SLP boards.
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                End If
            ElseIf NowDV = "DC6688FSE" Then
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    If NowP2 = "DC6688F62SE/SER/SEE" Or NowP2 = "DC6688F94SE" Then
                        SLProg_DownloadSize1()
                    Else
                        SLProg_DownloadSize1()
                    End If
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            ElseIf NowDV = "DC6688FLB" Then
                If NowP2 = "DC6688FL16B/FL16BT" Then
                    ' Doubling as in the profile overload: a ProgSize of 4096 and a DataSize of
                    ' 256 are passed as 8192 and 512.
                    SPIProg_DownloadSize1(ProgSize * 2, DataSize * 2)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                ElseIf NowP2 = "DC6688FL32B" Then
                    ' DC6688FL32B keeps ProgSize and DataSize as they are. A DC6688FLB part number
                    ' other than these two skips all sizing.
                    SPIProg_DownloadSize1(ProgSize, DataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                End If
            ElseIf NowDV = "DC6688F2SEN" Or NowDV = "DC6688F2SCN" Then
                ' Only SLP boards, DCT-EDP Rev3.0 and the FT2232D board are sized for DC6688F2SEN
                ' and DC6688F2SCN.
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            ElseIf NowDV = "DC6688F05S" Then
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                End If
            ElseIf NowDV = "DC6688FSB" Then
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize2()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            ElseIf NowDV = "DC6688FLE" Then
                If NowP2 = "DC6688FL16E/ET" Then
                    ' The FL16E/ET part doubles both sizes and pairs them with
                    ' SLProg_DownloadSize2. Other FLE parts use SLProg_DownloadSize1.
                    SPIProg_DownloadSize1(ProgSize * 2, DataSize * 2)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize2()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                Else
                    SPIProg_DownloadSize1(ProgSize, DataSize)
                    If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                        SLProg_DownloadSize1()
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                    ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                        InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                    End If
                End If
            ElseIf NowDV = "DC6688FLT" Then
                ' DC6688FLT takes the sizes unchanged and has no part-number split in either
                ' overload.
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize1()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            ElseIf NowDV = "DC6688BT" Or NowDV = "DC6688FLP" Or NowDV = "DC6688FSX" Or NowDV = "DC6688FLX" Then
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DCT-SLP Rev3.3" Or NowMS = "DC6688SLP-USB Rev3.2" Or NowMS = "DC6688SLP-USB Rev3.1" Or NowMS = "DC6688SLP-USB Rev3.0" Or NowMS = "DC6688SLP-USB Rev2.0" Then
                    SLProg_DownloadSize1()
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SLBoardProgramSize + SLBoardDataSize + SLBoardInfoSize, 16)
                ElseIf NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                ElseIf NowMS = "FT2232D TEST Rev1.0" Or NowMS = "DCT-EDP Rev3.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            End If
        ElseIf NowPF = "DC6088" Then
            If NowDV = "DC6088F5" Then
                ' DC6088F5 reaches InitialBufferAndFile only when EDP Rev2.0 is the chosen board.
                SPIProg_DownloadSize1(ProgSize, DataSize)
                If NowMS = "DC6688EDP-USB Rev2.0" Then
                    InitialBufferAndFile(SPIBoardProgramSize, SPIBoardDataSize, SPIBoardProgramSize + SPIBoardDataSize, 16)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks a default board from the current family and device, taking the first enabled flag in a
    ''' fixed order: SLP Rev3.3, Rev3.2, Rev3.1, Rev3.0. Only DC6388 falls back to EDP Rev2.0,
    ''' DC6688F05S tries only SLP Rev3.0 and then Rev2.0, and DC6088F5 only ever gets EDP Rev2.0.
    ''' If the family or device is not listed, or no candidate flag is set, NowMSG_ISPBoard keeps
    ''' its previous value.
    ''' </summary>
    Sub InitialTargetISPBoard()
        Dim NowPF As String
        Dim NowDV As String
        ' Reads the NowSelectWhichFamily and NowSelectWhichDevice globals, not a ProjectProfile or
        ' the SelectWhich settings the parameterless ISPBoard_Confirm3 uses.
        NowPF = NowSelectWhichFamily
        NowDV = NowSelectWhichDevice
        If NowPF = "DC6288" Then
            ' DC6288FT and DC6288FO share one default chain. EDP and test boards are never chosen
            ' here, even though ISPBoard_FormLoad lists them for DC6288.
            If NowDV = "DC6288FT" Or NowDV = "DC6288FO" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    NowMSG_ISPBoard = "DCT-SLP Rev3.3"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.2"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.1"
                ElseIf ISPBOARD_DC6688SLP_USB_V3 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.0"
                End If
            End If
        ElseIf NowPF = "DC6388" Then
            ' The DC6388 chain is the only one that continues past SLP Rev3.0 to EDP Rev2.0, and
            ' it skips SLP Rev2.0 along the way.
            If NowDV = "DC6388F30" Or NowDV = "DC6388FL32" Or NowDV = "DC6388FD" Then
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    NowMSG_ISPBoard = "DCT-SLP Rev3.3"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.2"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.1"
                ElseIf ISPBOARD_DC6688SLP_USB_V3 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.0"
                ElseIf ISPBOARD_DC6688EDP_USB_V2 = True Then
                    NowMSG_ISPBoard = "DC6688EDP-USB Rev2.0"
                End If
            End If
        ElseIf NowPF = "DC6688" Then
            ' This list names every DC6688 device that ISPBoard_FormLoad handles except
            ' DC6688F05S, which is tested separately; its combo has no Rev3.3, Rev3.2 or Rev3.1
            ' entry.
            If NowDV = "DC6688BT" Or NowDV = "DC6688F2SPN" Or NowDV = "DC6688F2STR" Or NowDV = "DC6688F2SEN" Or NowDV = "DC6688FST" Or NowDV = "DC6688FLP" Or NowDV = "DC6688F2SER" Or NowDV = "DC6688F2T" Or NowDV = "DC6688FSE" Or NowDV = "DC6688FLT" Or NowDV = "DC6688FLE" Or NowDV = "DC6688F4SE" Or NowDV = "DC6688F2SCN" Or NowDV = "DC6688FLX" Or NowDV = "DC6688FSX" Or NowDV = "DC6688FLB" Or NowDV = "DC6688FSB" Then
                ' The first set flag wins. When EnableISP_BOARD has turned every flag on, the
                ' chain stops at this test and picks "DCT-SLP Rev3.3", which is also the first
                ' entry ISPBoard_FormLoad adds for these devices.
                If ISPBOARD_DC6688SLP_USB_V3_3 = True Then
                    NowMSG_ISPBoard = "DCT-SLP Rev3.3"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_2 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.2"
                ElseIf ISPBOARD_DC6688SLP_USB_V3_1 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.1"
                ElseIf ISPBOARD_DC6688SLP_USB_V3 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.0"
                End If
            ElseIf NowDV = "DC6688F05S" Then
                ' With every flag on, DC6688F05S gets "DC6688SLP-USB Rev3.0", the first entry of
                ' its combo list.
                If ISPBOARD_DC6688SLP_USB_V3 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev3.0"
                ElseIf ISPBOARD_DC6688SLP_USB_V2 = True Then
                    NowMSG_ISPBoard = "DC6688SLP-USB Rev2.0"
                End If
            End If
        ElseIf NowPF = "DC6088" Then
            If NowDV = "DC6088F5" Then
                ' DC6088F5 has no fallback. Without the EDP Rev2.0 flag, NowMSG_ISPBoard keeps its
                ' previous value.
                If ISPBOARD_DC6688EDP_USB_V2 = True Then
                    NowMSG_ISPBoard = "DC6688EDP-USB Rev2.0"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the combo's selected board in NowMSG_ISPBoard and calls InitialOscFrequency, but only
    ''' when the name actually changes. A SelectedIndex of -1 means nothing is chosen; in that case
    ''' NowMSG_ISPBoard stays as it was and InitialOscFrequency is not called. Saving the same board
    ''' again also skips InitialOscFrequency, so it runs once per change of board, not on every
    ''' save.
    ''' </summary>
    Sub ISPBoard_SettingSave(ByRef Combo As ComboBox)
        If Not Combo.SelectedIndex = -1 Then
            ' SelectedItem is an Object compared against a String. The items are the display names
            ' ISPBoard_FormLoad added, so the comparison is between board names.
            If NowMSG_ISPBoard <> Combo.SelectedItem Then
                NowMSG_ISPBoard = Combo.SelectedItem
                ' Called after the assignment above, so the new board name is already in
                ' NowMSG_ISPBoard when InitialOscFrequency runs.
                InitialOscFrequency()
            End If
        End If
    End Sub
End Module
