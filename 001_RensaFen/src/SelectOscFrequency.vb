' Runs the oscillator-frequency step of a setup form. From the chosen family, device, part number
' and a board revision string, it decides whether the user types a frequency or picks one from a
' fixed list, then checks and stores the choice. OscFrequency_FormLoad calls one of the
' InitialInputMethod functions, which set up the shared controls and return 1 for text entry or 2
' for list entry into WhichInputMethod. It then preselects the current value through
' SearchStringInCombo. OscFrequency_SettingSave later reads whichever control is visible, checks
' typed values with CheckFrequencyWithinSpec, and writes Launch_Wizard.NowSelectWhichFrequency,
' which InitialOscFrequency fills with a default and the Confirm2 overloads copy onward.
Option Explicit On
Option Strict On
Module SelectOscFrequency
    ''' <summary>
    ''' Receives the return value of DisplayErrMessage, narrowed with CByte, so each error call in
    ''' OscFrequency_SettingSave can be written as an assignment; the value is never read
    ''' afterwards, and CByte throws if the result falls outside 0 to 255.
    ''' </summary>
    Dim TrashB As Byte
    '=================================Osc. Frequency Setting=====================================
    Sub OscFrequency_FormLoad(ByRef g As String, ByRef m As String, ByRef n As String, ByRef k As String, ByRef i As Single, ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox)

        ' The two accounts tested here skip every device rule and always get the full list from
        ' InitialInputMethod2; CheckFrequencyWithinSpec exempts the same two accounts, so both
        ' load and save treat them alike.
        If (frm_login.Account = "develop" Or frm_login.Account = "dcmango") Then
            ' WhichInputMethod is a shared value outside this module; 1 means the text box is
            ' active and 2 means the combo is active.
            WhichInputMethod = InitialInputMethod2(Form, Frame, Text, Label1, Label2, Combo)     'Select from Combo
            ' i is the frequency currently held; when no list entry parses to exactly that value,
            ' SearchStringInCombo returns -1 and the combo shows no selection, which
            ' OscFrequency_SettingSave later reports as an empty field.
            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
        Else

            ' g is compared with family names, m with device names, n with part numbers and k with
            ' board revision strings; a family that matches no Case falls through with the
            ' controls left as they were.
            Select Case g

                Case "DC6288"
                    WhichInputMethod = InitialInputMethod13(Form, Frame, Text, Label1, Label2, Combo)
                    Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                Case "DC6388"
                    WhichInputMethod = InitialInputMethod10(Form, Frame, Text, Label1, Label2, Combo)
                    Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                Case "DC6688"
                    Select Case m
                        Case "DC6688BT"
                            WhichInputMethod = InitialInputMethod13(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F2SPN", "DC6688F2STR", "DC6688FST"
                            WhichInputMethod = InitialInputMethod13(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FLP"
                            WhichInputMethod = InitialInputMethod10(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F2SER"
                            WhichInputMethod = InitialInputMethod4(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F2T"
                            WhichInputMethod = InitialInputMethod11(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FSE"
                            WhichInputMethod = InitialInputMethod10(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FLT"

                            ' One further account gets a different list for the FLT device: the 48
                            ' MHz list from InitialInputMethod12 for the FL96TE/TET part, and the
                            ' 24 MHz list from InitialInputMethod6 for every other part.
                            If frm_login.Account = "free48" Then

                                Select Case n
                                    Case "DC6688FL96TE/TET"
                                        WhichInputMethod = InitialInputMethod12(Form, Frame, Text, Label1, Label2, Combo)
                                    Case Else
                                        WhichInputMethod = InitialInputMethod6(Form, Frame, Text, Label1, Label2, Combo)
                                End Select
                            Else

                                Select Case n

                                    ' For all other accounts, the TE/TET parts get the 16 MHz list
                                    ' from InitialInputMethod10, and the named TH/TT/TC/TK parts
                                    ' get the single 12 MHz entry.
                                    Case "DC6688FL64TE/TET", "DC6688FL96TE/TET"
                                        WhichInputMethod = InitialInputMethod10(Form, Frame, Text, Label1, Label2, Combo)
                                    Case "DC6688FL96TH4", "DC6688FL32TH6(ES_B6)", "DC6688FL96TT/TH", "DC6688FL64TT/TH", "DC6688FL32TH", "DC6688FL32TT", "DC6688FL32TC", "DC6688FL16TT", "DC6688FL16TK/TV"
                                        WhichInputMethod = InitialInputMethod13(Form, Frame, Text, Label1, Label2, Combo)
                                End Select
                            End If
                            ' Placed after both inner Select blocks so the preselection runs
                            ' whichever list the part number chose.
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)

                        Case "DC6688FLE"
                            WhichInputMethod = InitialInputMethod10(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F4SE"
                            WhichInputMethod = InitialInputMethod4(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FSB"
                            WhichInputMethod = InitialInputMethod7(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F2SEN", "DC6688F2SCN"
                            ' For these two devices the board revision in k picks the list: the
                            ' EDP and test boards get 12 MHz only, and the SLP/USB revisions get
                            ' the six-entry list of InitialInputMethod4.
                            If (k = "DCT-EDP Rev3.0" Or k = "FT2232D TEST Rev1.0") Then
                                WhichInputMethod = InitialInputMethod13(Form, Frame, Text, Label1, Label2, Combo)
                            ElseIf (k = "DCT-SLP Rev3.3" Or k = "DC6688SLP-USB Rev3.2" Or k = "DC6688SLP-USB Rev3.1" Or k = "DC6688SLP-USB Rev3.0" Or k = "DC6688SLP-USB Rev2.0") Then
                                WhichInputMethod = InitialInputMethod4(Form, Frame, Text, Label1, Label2, Combo)
                                Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                            End If
                        Case "DC6688FLX"
                            WhichInputMethod = InitialInputMethod6(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FSX"
                            ' With the EDP or test boards, FSX offers 12 and 4 MHz; with any other
                            ' revision it gets the seven-entry list of InitialInputMethod9.
                            If (k = "DCT-EDP Rev3.0" Or k = "FT2232D TEST Rev1.0") Then
                                WhichInputMethod = InitialInputMethod14(Form, Frame, Text, Label1, Label2, Combo)
                            Else
                                WhichInputMethod = InitialInputMethod9(Form, Frame, Text, Label1, Label2, Combo)
                            End If
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688FLB"
                            WhichInputMethod = InitialInputMethod6(Form, Frame, Text, Label1, Label2, Combo)
                            Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                        Case "DC6688F05S"
                            ' F05S is configured only for the listed SLP/USB revisions, with 4 and
                            ' 3.6864 MHz; its default of 4 from InitialOscFrequency lands on index
                            ' 0.
                            If (k = "DCT-SLP Rev3.3" Or k = "DC6688SLP-USB Rev3.2" Or k = "DC6688SLP-USB Rev3.1" Or k = "DC6688SLP-USB Rev3.0" Or k = "DC6688SLP-USB Rev2.0") Then
                                WhichInputMethod = InitialInputMethod5(Form, Frame, Text, Label1, Label2, Combo)
                                Combo.SelectedIndex = SearchStringInCombo(Combo, i)
                            End If
                    End Select

                Case "DC6088"
                    ' This is the only path that chooses text entry, and only for device DC6088F5
                    ' on the named board revision; every other path uses a combo.
                    If m = "DC6088F5" Then
                        If (k = "DC6688EDP-USB Rev2.0") Then
                            WhichInputMethod = InitialInputMethod1(Form, Frame, Text, Label1, Label2, Combo)    'Text box input
                            ' CStr formats with the current culture, so the decimal separator
                            ' shown matches what IsNumeric and Single.Parse expect when
                            ' OscFrequency_SettingSave reads the box back.
                            Text.Text = CStr(i)
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Key filter for the typed frequency: KeyAscii is changed in place, and setting it to 0 tells
    ''' the caller to drop the key.
    ''' </summary>
    Sub OscFrequencyKeyPress(ByRef KeyAscii As Integer)
        ' Upper-casing does not affect the allowed set, which holds no letters; it only leaves
        ' letters out the same way in either case.
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        ' VB's And binds tighter than Or, so the middle test reads as "48 to 57", the digits;
        ' backspace 8, period 46 and delete 127 are also kept. For example, 'a' (97) becomes 'A'
        ' (65) and is then zeroed.
        If (KeyAscii = 8 Or KeyAscii = 46 Or KeyAscii > 47 And KeyAscii < 58 Or KeyAscii = 127) Then
        Else
            KeyAscii = 0
        End If
    End Sub

    ''' <summary>
    ''' Switches the shared controls to free text entry: the text box is shown and the combo is
    ''' hidden. OscFrequency_SettingSave relies on these Visible flags to choose its path.
    ''' </summary>
    Function InitialInputMethod1(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Input Oscillator Frequency"
        Text.Visible = True
        Combo.Visible = False
        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        ' KeyPreview lets the form's own key handlers see each keystroke before the text box does;
        ' the list methods turn it off, and a successful save turns it off again.
        Form.KeyPreview = True
        Return 1
    End Function

    ''' <summary>
    ''' Full list for the privileged accounts, ordered from 48 MHz down to 0.455 MHz; the return
    ''' value 2 marks combo mode.
    ''' </summary>
    Function InitialInputMethod2(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        ' Clearing first is needed because the same combo is reused each time the form loads with
        ' a different device.
        Combo.Items.Clear()

        ' Every entry is written with a period and then rewritten with DecSeparator, so the text
        ' parses under the current culture in SearchStringInCombo and OscFrequency_SettingSave;
        ' the padding spaces are removed by Trim before parsing.
        Combo.Items.Add(Replace(" 48.000 ", ".", DecSeparator))                      '48
        Combo.Items.Add(Replace(" 40.000 ", ".", DecSeparator))                      '40
        Combo.Items.Add(Replace(" 36.000 ", ".", DecSeparator))                      '36
        Combo.Items.Add(Replace(" 33.333333 ", ".", DecSeparator))                      '33.33
        Combo.Items.Add(Replace(" 32.000 ", ".", DecSeparator))                      '32
        Combo.Items.Add(Replace(" 30.000 ", ".", DecSeparator))                      '30
        Combo.Items.Add(Replace(" 29.4912 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 29.000 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 28.224 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 28.000 ", ".", DecSeparator))                      '28
        Combo.Items.Add(Replace(" 27.000 ", ".", DecSeparator))                      '27
        Combo.Items.Add(Replace(" 26.657851 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 25.000 ", ".", DecSeparator))                      '25
        Combo.Items.Add(Replace(" 24.576 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 24.000 ", ".", DecSeparator))                      '24
        Combo.Items.Add(Replace(" 22.1818 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 22.1184 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 20.2752 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 20.000 ", ".", DecSeparator))                      '20
        Combo.Items.Add(Replace(" 18.432 ", ".", DecSeparator))                      '18.432
        Combo.Items.Add(Replace(" 16.128 ", ".", DecSeparator))                      '16.128
        Combo.Items.Add(Replace(" 16.000 ", ".", DecSeparator))                      '16
        Combo.Items.Add(Replace(" 15.000 ", ".", DecSeparator))                      '15
        Combo.Items.Add(Replace(" 14.7456 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 14.318182 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 14.000 ", ".", DecSeparator))                      '14
        Combo.Items.Add(Replace(" 12.500 ", ".", DecSeparator))                      '12.5
        Combo.Items.Add(Replace(" 12.288 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                      '12
        Combo.Items.Add(Replace(" 11.2896 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))       '11.05
        Combo.Items.Add(Replace(" 10.000 ", ".", DecSeparator))                      '10
        Combo.Items.Add(Replace(" 9.216 ", ".", DecSeparator))                       '9.216
        Combo.Items.Add(Replace(" 8.192 ", ".", DecSeparator))                       '8.192
        Combo.Items.Add(Replace(" 8.064 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                       '8
        Combo.Items.Add(Replace(" 7.732523 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))                '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                        '6
        Combo.Items.Add(Replace(" 5.0688 ", ".", DecSeparator))                        '5.0688
        Combo.Items.Add(Replace(" 5.000 ", ".", DecSeparator))                        '5
        Combo.Items.Add(Replace(" 4.032 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                        '4
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))           '3.6864
        Combo.Items.Add(Replace(" 3.58 ", ".", DecSeparator))                        '3.58
        ' Whole-number entries contain no period, so Replace leaves them unchanged and they still
        ' parse, for example to 3.
        Combo.Items.Add(Replace(" 3 ", ".", DecSeparator))                           '3
        Combo.Items.Add(Replace(" 2.5 ", ".", DecSeparator))                         '2.5
        Combo.Items.Add(Replace(" 2 ", ".", DecSeparator))                           '2
        Combo.Items.Add(Replace(" 1.8432 ", ".", DecSeparator))                      '1.8
        Combo.Items.Add(Replace(" 1.2288 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 1 ", ".", DecSeparator))                           '1
        Combo.Items.Add(Replace(" 0.455 ", ".", DecSeparator))
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Six-entry list from 12 down to 3.6864 MHz, used for F2SER, F4SE, and F2SEN/F2SCN on the
    ''' SLP/USB boards; F4SE's default of 4 selects index 4.
    ''' </summary>
    Function InitialInputMethod4(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))     '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))               '7.3728
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                      '4
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))                     '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Two entries, 4 and 3.6864 MHz, used for F05S on the SLP/USB boards.
    ''' </summary>
    Function InitialInputMethod5(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Eleven entries from 24 down to 3.6864 MHz, used for FLX, FLB and some FLT parts; their
    ''' default of 12 is found at index 4, and 24 MHz matches the 24 MHz limit that
    ''' CheckFrequencyWithinSpec sets for FLX and FLB.
    ''' </summary>
    Function InitialInputMethod6(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 24.000 ", ".", DecSeparator))                     '24
        Combo.Items.Add(Replace(" 22.1184 ", ".", DecSeparator))     '22.1184
        Combo.Items.Add(Replace(" 20.000 ", ".", DecSeparator))                     '20
        Combo.Items.Add(Replace(" 14.7456 ", ".", DecSeparator))              '14.7456
        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))     '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))              '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                      '6
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                      '4
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))              '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Seven entries from 12 down to 3.6864 MHz, used for FSB; 12 at index 0 matches the 12 MHz
    ''' limit for FSB.
    ''' </summary>
    Function InitialInputMethod7(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))     '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))               '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                      '6
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                      '4
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))              '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Five entries from 12 down to 3.6864 MHz: the list of InitialInputMethod9 without 8 and 6
    ''' MHz.
    ''' </summary>
    Function InitialInputMethod8(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12.0
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))    '11.0592
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))          '7.3728
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                   '4.0
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))         '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' The same seven values as InitialInputMethod7; used for FSX when the board is not EDP or
    ''' test.
    ''' </summary>
    Function InitialInputMethod9(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12.0
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))    '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8.0
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))            '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                     '6.0
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                   '4.0
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))        '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Nine entries from 16 down to 3.6864 MHz, used for DC6388, FLP, FSE, FLE and the FLT TE/TET
    ''' parts; DC6388's default of 4 selects index 7.
    ''' </summary>
    Function InitialInputMethod10(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 16.000 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 14.7456 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12.0
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))    '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8.0
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))            '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                     '6.0
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                   '4.0
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))        '3.6864
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Only 4 and 0.455 MHz, used for F2T; its default of 4 selects index 0.
    ''' </summary>
    Function InitialInputMethod11(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 0.455 ", ".", DecSeparator))
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Eleven entries, InitialInputMethod10's list with 48 and 24 MHz added at the top, offered to
    ''' one specific account for the FL96TE/TET part.
    ''' </summary>
    Function InitialInputMethod12(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 48.000 ", ".", DecSeparator))                     '48.0
        Combo.Items.Add(Replace(" 24.000 ", ".", DecSeparator))                     '24.0
        Combo.Items.Add(Replace(" 16.000 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 14.7456 ", ".", DecSeparator))
        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12.0
        Combo.Items.Add(Replace(" 11.0592 ", ".", DecSeparator))    '11.0592
        Combo.Items.Add(Replace(" 8.000 ", ".", DecSeparator))                      '8.0
        Combo.Items.Add(Replace(" 7.3728 ", ".", DecSeparator))            '7.3728
        Combo.Items.Add(Replace(" 6.000 ", ".", DecSeparator))                     '6.0
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                   '4.0
        Combo.Items.Add(Replace(" 3.6864 ", ".", DecSeparator))
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function

    ''' <summary>
    ''' A single 12 MHz entry, so any held value other than 12 yields index -1 and no selection.
    ''' </summary>
    Function InitialInputMethod13(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Two entries, 12 and 4 MHz, used for FSX on the EDP or test boards.
    ''' </summary>
    Function InitialInputMethod14(ByRef Form As System.Windows.Forms.Form, ByRef Frame As System.Windows.Forms.GroupBox, ByRef Text As System.Windows.Forms.TextBox, ByRef Label1 As System.Windows.Forms.Label, ByRef Label2 As System.Windows.Forms.Label, ByRef Combo As System.Windows.Forms.ComboBox) As Integer

        Frame.Text = "Select Oscillator Frequency"
        Text.Visible = False
        Combo.Items.Clear()

        Combo.Items.Add(Replace(" 12.000 ", ".", DecSeparator))                     '12
        Combo.Items.Add(Replace(" 4.000 ", ".", DecSeparator))                      '4
        Combo.Visible = True

        Label1.Text = "MHz"
        Label1.Enabled = True
        Label1.Visible = True
        Label2.Visible = False
        Form.KeyPreview = False
        Return 2
    End Function
    ''' <summary>
    ''' Linear scan that returns the index of the first item whose trimmed text parses to exactly
    ''' Freq, or -1 when none does or the list is empty. For example, Freq 11.0592 against
    ''' InitialInputMethod4's list returns 1.
    ''' </summary>
    Function SearchStringInCombo(ByVal Combo As System.Windows.Forms.ComboBox, ByVal Freq As Single) As Integer
        Dim CompFreq As Single
        Dim LoadedString As String
        Dim i As Integer
        Dim ic1 As Integer = Combo.Items.Count - 1
        SearchStringInCombo = -1
        For i = 0 To ic1
            LoadedString = CStr(Combo.Items.Item(i))
            LoadedString = LoadedString.Trim()
            ' Single.Parse uses the current culture, which is why the items were written with
            ' DecSeparator; an item that is not a number would throw here.
            CompFreq = Single.Parse(LoadedString)
            ' Exact floating-point equality works because both sides come from parsing or
            ' assigning the same decimal literal to a Single; a value rounded differently, such as
            ' 11.059 for 11.0592, returns -1.
            If Freq = CompFreq Then
                SearchStringInCombo = i
                Exit For
            End If
        Next
    End Function
    '==
    Sub OscFrequency_Confirm2(ByRef Profile As ProjectProfile)
        ' Copies the frequency the wizard now holds into the given profile; call it only after
        ' OscFrequency_SettingSave has returned 1, or an earlier value is copied.
        Profile.eSelectWhichFrequency = Launch_Wizard.NowSelectWhichFrequency
    End Sub
    '                                              '原本Public Var.2008/03/04 
    Sub OscFrequency_Confirm2()
        ' Parameterless overload that writes the wizard's frequency into the module-level
        ' SelectWhichFrequency instead of a profile.
        SelectWhichFrequency = Launch_Wizard.NowSelectWhichFrequency
    End Sub
    '==
    Function OscFrequency_SettingSave(ByRef Form As System.Windows.Forms.Form, ByRef Text As System.Windows.Forms.TextBox, ByRef Combo As System.Windows.Forms.ComboBox) As Integer
        ' Returns 1 when the frequency is accepted and stored in
        ' Launch_Wizard.NowSelectWhichFrequency, and 2 after an error message has been shown, so
        ' the caller can keep the form open on 2.
        Dim InputMethod1H As Single
        Dim Result As Integer
        ' The path depends on which control InitialInputMethod1 or the list methods left visible
        ' at load time.
        If Text.Visible = True Then
            If Text.Text <> "" Then
                ' IsNumeric rejects text such as "12a" before Single.Parse runs, so the parse
                ' below cannot fail on non-numeric input.
                If Not IsNumeric(Text.Text) Then
                    TrashB = CByte(DisplayErrMessage(ShowMsgMode, "Invalid frequency!", sFile_SYS, ErrLineNo, 16, Nothing))
                    Result = 2
                    Return Result
                Else
                    InputMethod1H = Single.Parse(Text.Text)
                    ' Math.Round works on the Double widening of the Single and returns a Double,
                    ' hence the CSng. For example, 5.99996 rounds to 6.0 and passes a 6 MHz limit,
                    ' while 6.00006 rounds to 6.0001 and fails it.
                    InputMethod1H = CSng(Math.Round(InputMethod1H, 4))
                    ' Only typed values are range-checked; a rejected value is not stored, so the
                    ' wizard keeps its previous frequency.
                    If CheckFrequencyWithinSpec(InputMethod1H) = 0 Then
                        Launch_Wizard.NowSelectWhichFrequency = InputMethod1H
                        ' Turns off the key preview that InitialInputMethod1 enabled, only once a
                        ' valid value has been accepted.
                        Form.KeyPreview = False
                        Result = 1
                        Return Result
                    Else
                        TrashB = CByte(DisplayErrMessage(ShowMsgMode, "Frequency out of specification!", sFile_SYS, ErrLineNo, 16, Nothing))
                        Result = 2
                        Return Result
                    End If
                End If
            Else
                TrashB = CByte(DisplayErrMessage(ShowMsgMode, "Frequency field is empty!", sFile_SYS, ErrLineNo, 16, Nothing))
                Result = 2
                Return Result
            End If
        Else
            ' Combo values skip CheckFrequencyWithinSpec, since the per-device lists are fixed at
            ' load time.
            If Combo.Visible = True Then
                Dim LoadedString As String
                ' SelectedItem is Nothing when SearchStringInCombo found no match at load and the
                ' user has not picked anything since.
                If Combo.SelectedItem Is Nothing Then
                    TrashB = CByte(DisplayErrMessage(ShowMsgMode, "Frequency field is empty!", sFile_SYS, ErrLineNo, 16, Nothing))
                    Result = 2
                    Return Result
                End If
                LoadedString = CStr(Combo.SelectedItem)
                ' The selected text is parsed the same way as in SearchStringInCombo, so a value
                ' selected at load is stored back unchanged.
                Launch_Wizard.NowSelectWhichFrequency = Single.Parse(LoadedString.Trim())
                Result = 1
                Return Result
            Else
                ' With neither control visible, nothing is stored and the result still counts as
                ' success.
                Result = 1
                Return Result
            End If
        End If
    End Function
    '==
    Function CheckFrequencyWithinSpec(ByRef Frequency As Single) As Integer
        ' Returns 0 when Frequency is within the limit for the current family and device, and 1
        ' when it is above it. The comparison is inclusive, so for DC6088F5 a value of 6 returns 0
        ' and 6.0001 returns 1. Families, devices and accounts that match no branch are never
        ' assigned, so they return the Integer default of 0 and every value passes.
        Dim Family As String
        Dim Device As String
        Dim PartNo As String
        Family = Launch_Wizard.NowSelectWhichFamily
        Device = Launch_Wizard.NowSelectWhichDevice
        PartNo = Launch_Wizard.NowSelectWhichPartNo2
        ' The same two accounts that get the full list at load have no upper limit here.
        If frm_login.Account <> "dcmango" And frm_login.Account <> "develop" Then

            ' Each branch sets only an upper bound: 16 MHz for DC6288, DC6388, BT, FLP, FLE and
            ' FLT, 24 for FLX and FLB, 12 for the FS devices, and 6 for DC6088F5.
            If Family = "DC6288" Then
                If Frequency <= 16 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
            ElseIf Family = "DC6388" Then
                If Frequency <= 16 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
            ElseIf Family = "DC6688" Then
                If Device = "DC6688BT" Then
                    If Frequency <= 16 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                ElseIf Device = "DC6688FLP" Or Device = "DC6688FLE" Or Device = "DC6688FLT" Then
                    If Frequency <= 16 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                ElseIf Device = "DC6688FLX" Then
                    If Frequency <= 24 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                ElseIf Device = "DC6688FST" Or Device = "DC6688FSE" Or Device = "DC6688FSX" Or Device = "DC6688FSB" Then
                    If Frequency <= 12 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                ElseIf Device = "DC6688FLB" Then
                    If Frequency <= 24 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                End If
            ElseIf Family = "DC6088" Then
                If Device = "DC6088F5" Then
                    If Frequency <= 6 Then CheckFrequencyWithinSpec = 0 Else CheckFrequencyWithinSpec = 1
                End If
            End If
        End If
    End Function
    '========================Initial Osc Frequency 2008/03/04（See function K3CheckConnect2）修改與其對應==
    Sub InitialOscFrequency()
        ' Sets the default frequency that OscFrequency_FormLoad then preselects or writes into the
        ' text box. Devices not listed here leave Launch_Wizard.NowSelectWhichFrequency as it was,
        ' so call this before loading the form.
        Dim Family As String
        Dim Device As String
        Family = Launch_Wizard.NowSelectWhichFamily
        Device = Launch_Wizard.NowSelectWhichDevice
        '採取Public Variable的方式======================
        If Family = "DC6288" Then
            If Device = "DC6288FT" Or Device = "DC6288FO" Then
                ' 12.0 is present in the single-entry InitialInputMethod13 list, so the
                ' preselection finds index 0.
                Launch_Wizard.NowSelectWhichFrequency = 12.0
            End If
        ElseIf Family = "DC6388" Then
            If Device = "DC6388FD" Or Device = "DC6388F30" Or Device = "DC6388FL32" Then
                Launch_Wizard.NowSelectWhichFrequency = 4.0
            End If
        ElseIf Family = "DC6688" Then
            ' Each default here appears in its device's list: for example FLX gets 12 and finds it
            ' at index 4 of InitialInputMethod6, and FSB finds it at index 0 of
            ' InitialInputMethod7.
            If Device = "DC6688BT" Or Device = "DC6688F2SPN" Or Device = "DC6688F2STR" Or Device = "DC6688FST" Or Device = "DC6688FLP" Or Device = "DC6688FSE" Or Device = "DC6688FLE" Or Device = "DC6688FLT" Or Device = "DC6688FLX" Or Device = "DC6688FSX" Or Device = "DC6688FLB" Or Device = "DC6688FSB" Then
                Launch_Wizard.NowSelectWhichFrequency = 12.0
            ElseIf Device = "DC6688F4SE" Then
                Launch_Wizard.NowSelectWhichFrequency = 4.0
            ElseIf Device = "DC6688F2SEN" Or Device = "DC6688F2SER" Or Device = "DC6688F2T" Or Device = "DC6688F2SCN" Or Device = "DC6688F05S" Then
                ' 4.0 appears in each list these devices can get: index 4 for F2SER and
                ' F2SEN/F2SCN on SLP boards, index 0 for F2T and F05S.
                Launch_Wizard.NowSelectWhichFrequency = 4.0
            End If
        ElseIf Family = "DC6088" Then
            If Device = "DC6088F5" Then
                ' 6.0 equals the DC6088F5 limit in CheckFrequencyWithinSpec, so saving the text
                ' box unchanged passes the check.
                Launch_Wizard.NowSelectWhichFrequency = 6.0
            End If
        End If
        '=============================================================================
    End Sub
End Module
