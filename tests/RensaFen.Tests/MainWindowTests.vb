Imports System.IO
Imports System.Reflection
Imports RensaFen

''' <summary>
''' The main window's choices (family, device, part, board, frequency, flash size) and its files
''' (program, data, customer information), driven as a user drives them in the window Main opens.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' The folder of the assembly that holds OnePageConfig; SETTINGS.TXT is looked up here, so each
    ''' test can start Main from the same settings and leave none behind.
    ''' </summary>
    Private ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(OnePageConfig).Assembly.Location)

    ''' <summary>
    ''' Starts the program through Main with a fresh SETTINGS.TXT, runs body in the window once it
    ''' shows, then closes it. The session SETTINGS.TXT keeps is removed again for the next start.
    ''' </summary>
    Private Sub InWindow(body As Action(Of OnePageConfig))
        Dim settings = Path.Combine(ExeDir, "SETTINGS.TXT")
        ' Deleting first makes Main start without a saved session; File.Delete raises no error
        ' when the file is absent, so the first test run needs no special case.
        File.Delete(settings)
        Try
            Ui.Run(Sub()
                       ' Records whether the callback ever ran, so a window that never opens fails
                       ' the test instead of passing with none of body's assertions run.
                       Dim shown = False
                       ' Registered before Main is called, so it is in place when the window
                       ' appears.
                       WhenShown(Of OnePageConfig)(Sub(f)
                                                        shown = True
                                                        body(f)
                                                    End Sub)
                       ' Main is the program's real entry point, so the window is built and wired
                       ' exactly as a user would get it.
                       ISP_MAIN_.Main()
                       ' Checked after Main returns, when the window has closed and the callback
                       ' has either run or not.
                       Assert.True(shown, "The main window did not open.")
                   End Sub)
        Finally
            ' In Finally so the session file is removed even when an assertion inside body throws.
            File.Delete(settings)
        End Try
    End Sub

    ''' <summary>Picks family, device and (when the list is open) part, as a user does.</summary>
    Private Sub PickPart(f As OnePageConfig, family As String, device As String, part As String)
        Pick(f.SelectFamilyCombo, family)
        Pick(f.SelectDeviceCombo, device)
        ' A device with a single part fills and locks the part box itself, so Pick is skipped
        ' then; that is why DC6688F2SEN is picked with an empty part name.
        If f.SelectPartNoCombo.Enabled Then Pick(f.SelectPartNoCombo, part)
    End Sub

    ''' <summary>Types text into a box and presses Enter.</summary>
    Private Sub TypeEnter(box As Control, text As String)
        box.Text = text
        ' OnKeyDown is protected on Control, so it is reached by reflection; calling it raises
        ' KeyDown as if Enter were pressed, which runs the same handler a user's Enter would.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Enter)})
        ' Lets work the handler queued on the message loop run before the caller checks the
        ' window's state.
        Application.DoEvents()
    End Sub

    Private Function NewFolder() As String
        ' A GUID in the name gives each test its own folder, so files from different tests never
        ' collide.
        Dim d = Path.Combine(Path.GetTempPath(), "rensafen-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Writes an Intel HEX file with one data record per entry (address, bytes).</summary>
    Private Function WriteHex(folder As String, name As String, ParamArray records As Tuple(Of Integer, Byte())()) As String
        Dim lines As New List(Of String)
        For Each r In records
            ' Header of a data record: byte count, address high byte then low byte, record type 0.
            ' CByte throws OverflowException for values over 255, so a record must hold at most
            ' 255 bytes and start below &H10000.
            Dim rec As New List(Of Byte) From {CByte(r.Item2.Length), CByte(r.Item1 >> 8), CByte(r.Item1 And &HFF), 0}
            rec.AddRange(r.Item2)
            Dim sum = rec.Sum(Function(b) CInt(b))
            ' Two's complement of the low byte of the sum, so all bytes of the record add to 0
            ' modulo 256; the outer And turns a sum whose low byte is 0 into 0 instead of 256.
            ' Example: one byte 00 at &H800 gives 01+08+00+00+00 = 9, checksum 256-9 = &HF7, line
            ' :0108000000F7.
            rec.Add(CByte((256 - (sum And &HFF)) And &HFF))
            lines.Add(":" & String.Concat(rec.Select(Function(b) b.ToString("X2"))))
        Next
        ' End-of-file record that closes the HEX file.
        lines.Add(":00000001FF")
        Dim file = Path.Combine(folder, name)
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    Private Function Bytes(first As Integer, count As Integer) As Byte()
        ' Count consecutive values from first, wrapping at 256: Bytes(&H80, 16) is &H80 to &H8F,
        ' Bytes(0, 2049) repeats 0 to 255 and ends with a 0.
        Return Enumerable.Range(first, count).Select(Function(i) CByte(i And &HFF)).ToArray()
    End Function

    ''' <summary>The checksum field of the firmware ID: the low 16 bits, as four hex digits.</summary>
    Private Function Cs(sum As Long) As String
        ' Only the low 16 bits are shown, so a sum of &H12345 appears as 2345.
        Return (sum And &HFFFF).ToString("X4")
    End Function

    <Fact>
    Public Sub FamilyDeviceAndPartEachFollowTheLevelAboveAndKeepTheOtherEntries()
        InWindow(Sub(f)
                     ' The device box stays locked until a family is chosen.
                     Assert.False(f.SelectDeviceCombo.Enabled)
                     Pick(f.SelectFamilyCombo, "DC6688")
                     ' Picking a family leaves all four families in the list, in this order.
                     Assert.Equal({"DC6088", "DC6288", "DC6688", "DC6388"}, Entries(f.SelectFamilyCombo))
                     Assert.Equal("DC6688", f.SelectFamilyCombo.Text)
                     Dim devices = Entries(f.SelectDeviceCombo)
                     Assert.Equal("-Please Select-", devices(0))
                     Assert.Contains("DC6688FLT", devices)
                     Assert.DoesNotContain("DC6688F2T", devices)
                     Assert.False(f.SelectPartNoCombo.Enabled)

                     Pick(f.SelectDeviceCombo, "DC6688FLT")
                     ' Choosing a real device drops the "-Please Select-" entry, so the list is
                     ' exactly one shorter than before.
                     Assert.Equal(devices.Length - 1, f.SelectDeviceCombo.Items.Count)
                     Assert.Equal("DC6688FLT", f.SelectDeviceCombo.Text)
                     Dim parts = Entries(f.SelectPartNoCombo)
                     Assert.Equal("-Please Select-", parts(0))
                     Assert.Contains("DC6688FL32TT", parts)
                     ' Boards are offered only once a part is chosen.
                     Assert.False(f.SelectSLBoardCombo.Enabled)

                     Pick(f.SelectPartNoCombo, "DC6688FL32TT")
                     Assert.Equal(parts.Length - 1, f.SelectPartNoCombo.Items.Count)
                     Assert.Equal("DC6688FL32TT", f.SelectPartNoCombo.Text)
                     ' The part is also written to the shared Launch_Wizard state that the other
                     ' settings and the next run read.
                     Assert.Equal("DC6688FL32TT", Launch_Wizard.NowSelectWhichPartNo2)

                     ' A device with one part takes it and locks the box.
                     Pick(f.SelectDeviceCombo, "DC6688F2SEN")
                     Assert.Equal({"DC6688F2SENP"}, Entries(f.SelectPartNoCombo))
                     Assert.False(f.SelectPartNoCombo.Enabled)

                     ' A new family clears what was chosen below it.
                     Pick(f.SelectFamilyCombo, "DC6288")
                     Assert.Equal({"-Please Select-", "DC6288FO", "DC6288FT"}, Entries(f.SelectDeviceCombo))
                     ' The device held in Launch_Wizard is cleared, not just the box.
                     Assert.Equal("", Launch_Wizard.NowSelectWhichDevice)
                     Assert.Equal(0, f.SelectPartNoCombo.Items.Count)
                     Assert.Equal(0, f.SelectSLBoardCombo.Items.Count)
                     ' Messages collects every message the window shows; none appeared through all
                     ' these changes.
                     Assert.Empty(Messages)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PartFillsBoardsSizesAndVoltageAndTheBoardFillsTheFrequencies()
        InWindow(Sub(f)
                     ' Set before the part is picked, which is when the voltage box is filled;
                     ' reset in Finally so other tests see it empty.
                     Public1.SLPG_Voltage = "3.3"
                     Try
                         PickPart(f, "DC6688", "DC6688FLT", "DC6688FL32TT")
                     Finally
                         Public1.SLPG_Voltage = ""
                     End Try
                     Assert.Equal({"-Please Select-", "DCT-SLP Rev3.3", "DC6688SLP-USB Rev3.2", "DC6688SLP-USB Rev3.1", "DCT-EDP Rev3.0", "DC6688EDP-USB Rev2.0", "FT2232D TEST Rev1.0"}, Entries(f.SelectSLBoardCombo))
                     Dim sizes = Entries(f.SelectProgSizeCombo)
                     ' Only the ends of the size list are checked: 31 first after the prompt, then
                     ' 30.5, down to 2.5 last.
                     Assert.Equal({"-Please Select-", "31", "30.5"}, sizes.Take(3).ToArray())
                     Assert.Equal("2.5", sizes.Last())
                     Assert.Equal("3.3", f.VoltageTextBox.Text)
                     ' No frequencies until a board is chosen, and the program file box stays
                     ' locked until a flash size is chosen.
                     Assert.Equal(0, f.SelectFreqCombo.Items.Count)
                     Assert.False(f.ProgFilePanel.Enabled)

                     Pick(f.SelectSLBoardCombo, "DCT-SLP Rev3.3")
                     ' Six is the seven entries above minus the prompt, which is dropped once a
                     ' board is chosen.
                     Assert.Equal(6, f.SelectSLBoardCombo.Items.Count)
                     ' A frequency list with one entry selects it at once; entries carry their
                     ' padding spaces, so the exact text is compared.
                     Assert.Equal({" 12.000 "}, Entries(f.SelectFreqCombo))
                     Assert.Equal(" 12.000 ", f.SelectFreqCombo.Text)
                     Assert.True(f.SLBoardOption.Enabled)

                     ' The flash size opens the file boxes: a data file for the rest of the flash.
                     Pick(f.SelectProgSizeCombo, "16")
                     Assert.True(f.ProgFilePanel.Enabled)
                     Assert.True(f.DataFilePanel.Enabled)
                     ' Both sizes count 16-byte units: 16 KB is 16384/16 = 1024 and the remaining
                     ' 15 KB is 15360/16 = 960.
                     Assert.Equal(1024, Launch_Wizard.NowProgSize)
                     Assert.Equal(960, Launch_Wizard.NowDataSize)
                     Assert.Empty(Messages)
                 End Sub)
    End Sub

    <Fact>
    Public Sub TrimOptionsFollowThePartAndBoard()
        InWindow(Sub(f)
                     ' On an SLP board DC6288FT shows them greyed, DC6288FO32 lets either be chosen.
                     PickPart(f, "DC6288", "DC6288FT", "DC6288FT16")
                     Pick(f.SelectSLBoardCombo, "DC6688SLP-USB Rev3.1")
                     ' The trim choices are shown but locked for this part.
                     Assert.True(f.FactTrimRadio.Visible And f.OnSiteTrimRadio.Visible)
                     Assert.False(f.FactTrimRadio.Enabled Or f.OnSiteTrimRadio.Enabled)

                     PickPart(f, "DC6288", "DC6288FO", "DC6288FO32(TC_12)")
                     Pick(f.SelectSLBoardCombo, "DC6688SLP-USB Rev3.2")
                     Assert.True(f.FactTrimRadio.Visible And f.OnSiteTrimRadio.Visible)
                     ' For this part both trim choices are shown and can be chosen.
                     Assert.True(f.FactTrimRadio.Enabled And f.OnSiteTrimRadio.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub TypedFrequencyOutsideThePartsRangeIsRefused()
        InWindow(Sub(f)
                     PickPart(f, "DC6088", "DC6088F5", "DC6088F5 (32KB)")
                     Pick(f.SelectSLBoardCombo, "DC6688EDP-USB Rev2.0")
                     ' On this board the frequency is typed into a text box instead of picked from
                     ' the list, and the box starts at 6.
                     Assert.True(f.SelectFreqTextBox.Visible)
                     Assert.False(f.SelectFreqCombo.Visible)
                     Assert.Equal("6", f.SelectFreqTextBox.Text)

                     ' 8 is refused and the held frequency stays at the earlier 6.
                     TypeEnter(f.SelectFreqTextBox, "8")
                     Assert.Equal({"Frequency out of specification!"}, Messages)
                     Assert.Equal(6.0F, Launch_Wizard.NowSelectWhichFrequency)

                     Messages.Clear()
                     ' A lone period is not a number, so it is refused with a different message.
                     TypeEnter(f.SelectFreqTextBox, ".")
                     Assert.Equal({"Invalid frequency!"}, Messages)

                     Messages.Clear()
                     ' 5.5 is accepted without a message and becomes the held frequency.
                     TypeEnter(f.SelectFreqTextBox, "5.5")
                     Assert.Empty(Messages)
                     Assert.Equal(5.5F, Launch_Wizard.NowSelectWhichFrequency)
                 End Sub)
    End Sub

    <Fact>
    Public Sub FrequencyBoxLetsOnlyDigitsAndThePeriodThrough()
        InWindow(Sub(f)
                     PickPart(f, "DC6088", "DC6088F5", "DC6088F5 (32KB)")
                     Pick(f.SelectSLBoardCombo, "DC6688EDP-USB Rev2.0")
                     ' OnKeyPress is protected, so it is reached by reflection; Handled set to
                     ' True means the character is kept out of the box.
                     Dim press = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
                     For Each c In "5a.,x"
                         Dim e As New KeyPressEventArgs(c)
                         press.Invoke(f.SelectFreqTextBox, {e})
                         ' Digits and the period pass, while a, the comma and x are held back.
                         Assert.Equal(Not (Char.IsDigit(c) Or c = "."c), e.Handled)
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub ProgramFileLoadsByBrowseAndByTypedPathWithItsChecksumAndHistory()
        Dim folder = NewFolder()
        ' DC6688F2SEN: 2 KB of program flash, no size list, no data flash.
        Dim hex = WriteHex(folder, "prog.hex", Tuple.Create(0, Bytes(1, 16)), Tuple.Create(&H100, Bytes(&H80, 16)))
        Dim bin = Path.Combine(folder, "prog.bin")
        File.WriteAllBytes(bin, Bytes(7, 100))
        InWindow(Sub(f)
                     PickPart(f, "DC6688", "DC6688F2SEN", "")
                     Assert.True(f.ProgFilePanel.Enabled)

                     f.OpenFileDialog1.FileName = hex
                     f.ProgBrowseButton.PerformClick()
                     Application.DoEvents()
                     Assert.Empty(Messages)
                     Assert.Equal(hex, Launch_Wizard.NowSelectedFileNameProgram)
                     ' The whole 2 KB program flash is summed: the 32 bytes of the two records
                     ' plus 0xFF for each of the 2048-32 bytes no record covers.
                     Dim hexSum = Bytes(1, 16).Sum(Function(b) CLng(b)) + Bytes(&H80, 16).Sum(Function(b) CLng(b)) + 255L * (2048 - 32)
                     ' The label reads FFFF:FFFF: followed by the checksum when no customer
                     ' information file is loaded.
                     Assert.Equal("FFFF:FFFF:" & Cs(hexSum), f.ChecksumLabel.Text)

                     TypeEnter(f.SelectProgFileCombo, bin)
                     Assert.Empty(Messages)
                     Assert.Equal(bin, Launch_Wizard.NowSelectedFileNameProgram)
                     ' A binary file starts at address 0, so its 100 bytes are followed by
                     ' 2048-100 bytes filled with 0xFF.
                     Assert.Equal("FFFF:FFFF:" & Cs(Bytes(7, 100).Sum(Function(b) CLng(b)) + 255L * (2048 - 100)), f.ChecksumLabel.Text)
                     ' The history lists the newest file first.
                     Assert.Equal({bin, hex}, Entries(f.SelectProgFileCombo))

                     ' Picking the older entry from the history loads it again.
                     Pick(f.SelectProgFileCombo, hex)
                     Assert.Equal(hex, Launch_Wizard.NowSelectedFileNameProgram)
                     Assert.Equal("FFFF:FFFF:" & Cs(hexSum), f.ChecksumLabel.Text)
                     ' Loading an older entry again moves it to the front.
                     Assert.Equal({hex, bin}, Entries(f.SelectProgFileCombo))
                     Assert.Empty(Messages)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ProgramFileTooLargeForTheSizeOrMissingIsRefused()
        Dim folder = NewFolder()
        Dim fits = Path.Combine(folder, "fits.bin")
        ' 2048 bytes fills DC6688F2SEN's program flash exactly; big.bin is one byte over.
        File.WriteAllBytes(fits, Bytes(0, 2048))
        Dim big = Path.Combine(folder, "big.bin")
        File.WriteAllBytes(big, Bytes(0, 2049))
        ' Only one byte, but at address &H800, the first byte past the 2 KB flash, so the check
        ' goes by address, not file length.
        Dim far = WriteHex(folder, "far.hex", Tuple.Create(&H800, Bytes(0, 1)))
        InWindow(Sub(f)
                     PickPart(f, "DC6688", "DC6688F2SEN", "")
                     TypeEnter(f.SelectProgFileCombo, fits)
                     Assert.Empty(Messages)
                     Assert.Equal(fits, Launch_Wizard.NowSelectedFileNameProgram)

                     TypeEnter(f.SelectProgFileCombo, big)
                     ' The exact message text, trailing space included, is compared.
                     Assert.Equal({"Program File larger than memory size !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameProgram)
                     ' A refused file also clears the box's selection.
                     Assert.Equal(-1, f.SelectProgFileCombo.SelectedIndex)

                     Messages.Clear()
                     TypeEnter(f.SelectProgFileCombo, far)
                     Assert.Equal({"Program File larger than memory size !!"}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameProgram)

                     Messages.Clear()
                     TypeEnter(f.SelectProgFileCombo, Path.Combine(folder, "none.hex"))
                     Assert.Equal({"Program File not found !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameProgram)
                     ' Only the file that loaded is kept in the history; refused and missing ones
                     ' are not added.
                     Assert.Equal({fits}, Entries(f.SelectProgFileCombo))
                 End Sub)
    End Sub

    ''' <summary>
    ''' DC6688FL32TT with 16 KB of program flash leaves 15 KB of data flash. Its firmware ID adds the
    ''' program and data sums and 0x1FE00.
    ''' </summary>
    Private Sub PickFL32TT16(f As OnePageConfig)
        ' Order matters: the part fills the boards and sizes, the board fills the frequency, and
        ' the size opens the file panels.
        PickPart(f, "DC6688", "DC6688FLT", "DC6688FL32TT")
        Pick(f.SelectSLBoardCombo, "DCT-SLP Rev3.3")
        Pick(f.SelectProgSizeCombo, "16")
    End Sub

    ''' <summary>The sum of an area of size bytes holding data at the given places, the rest filled.</summary>
    Private Function AreaSum(size As Integer, fill As Byte(), ParamArray records As Tuple(Of Integer, Byte())()) As Long
        ' Builds the flash image the window is expected to sum: fill repeats across the area, then
        ' each record overwrites its range. Example: size 6 with fill {2, 0, 0} and no records
        ' gives 2,0,0,2,0,0, sum 4.
        Dim area(size - 1) As Byte
        For i = 0 To size - 1
            area(i) = fill(i Mod fill.Length)
        Next
        For Each r In records
            Array.Copy(r.Item2, 0, area, r.Item1, r.Item2.Length)
        Next
        Return area.Sum(Function(b) CLng(b))
    End Function

    <Fact>
    Public Sub FillRadiosChangeTheChecksumOfAHexFileWithGaps()
        Dim folder = NewFolder()
        Dim a = Tuple.Create(0, Bytes(1, 16))
        Dim b = Tuple.Create(&H100, Bytes(&H80, 16))
        Dim prog = WriteHex(folder, "prog.hex", a, b)
        Dim data = WriteHex(folder, "data.hex", b)
        ' (62-32)*512 = 15360 bytes, the 15 KB data flash, each 0xFF when no data file is loaded:
        ' 15360*255 = 3916800.
        Dim blankData = (62L - 32) * 255 * 512
        InWindow(Sub(f)
                     PickFL32TT16(f)
                     TypeEnter(f.SelectProgFileCombo, prog)
                     ' Filling unused program bytes with 0xFF is the default.
                     Assert.True(f.ProgFillFFRadio.Checked)
                     Assert.True(f.ProgFillRstRadio.Enabled)
                     ' The checksum adds the program image, the blank data flash and &H1FE00, then
                     ' keeps the low 16 bits.
                     Assert.Equal("FFFF:FFFF:" & Cs(AreaSum(16384, {255}, a, b) + blankData + &H1FE00), f.ChecksumLabel.Text)

                     f.ProgFill00Radio.PerformClick()
                     ' The 00 choice is held as 0; the gaps are then summed as zeros.
                     Assert.Equal(0, Launch_Wizard.NowFillNotUsedByteProgram)
                     Assert.Equal("FFFF:FFFF:" & Cs(AreaSum(16384, {0}, a, b) + blankData + &H1FE00), f.ChecksumLabel.Text)

                     f.ProgFillRstRadio.PerformClick()
                     ' The third fill choice is held as 3, and its gaps follow the repeating
                     ' pattern 2, 0, 0.
                     Assert.Equal(3, Launch_Wizard.NowFillNotUsedByteProgram)
                     Dim progRst = AreaSum(16384, {2, 0, 0}, a, b)
                     Assert.Equal("FFFF:FFFF:" & Cs(progRst + blankData + &H1FE00), f.ChecksumLabel.Text)

                     ' The data flash has the same choice.
                     TypeEnter(f.SelectDataFileCombo, data)
                     ' A loaded data file replaces the blank data sum; its record sits at &H100
                     ' inside the 15 KB data area, the rest filled with 0xFF.
                     Assert.Equal("FFFF:FFFF:" & Cs(progRst + AreaSum(15360, {255}, b) + &H1FE00), f.ChecksumLabel.Text)
                     f.DataFillRstRadio.PerformClick()
                     Assert.Equal(3, Launch_Wizard.NowFillNotUsedByteData)
                     Assert.Equal("FFFF:FFFF:" & Cs(progRst + AreaSum(15360, {2, 0, 0}, b) + &H1FE00), f.ChecksumLabel.Text)
                     Assert.Empty(Messages)
                 End Sub)
    End Sub

    <Fact>
    Public Sub DataAndCustomerInformationFilesLoadForAPartThatHasThem()
        Dim folder = NewFolder()
        Dim prog = Path.Combine(folder, "prog.bin")
        File.WriteAllBytes(prog, Bytes(3, 1000))
        Dim data = Path.Combine(folder, "data.bin")
        File.WriteAllBytes(data, Bytes(9, 500))
        Dim cust = Path.Combine(folder, "cust.bin")
        ' The first four bytes become the 1234:5678 fields of the checksum label; the seventh and
        ' eighth become the first two trim bytes.
        File.WriteAllBytes(cust, {&H12, &H34, &H56, &H78, 0, 0, &HA5, &H5A})
        InWindow(Sub(f)
                     PickFL32TT16(f)
                     Assert.True(f.DataFilePanel.Enabled)
                     Assert.True(f.CustInfoPanel.Enabled)
                     TypeEnter(f.SelectProgFileCombo, prog)
                     ' The binary program sits at address 0 and the rest of the 16 KB is filled
                     ' with 0xFF.
                     Dim progSum = AreaSum(16384, {255}, Tuple.Create(0, Bytes(3, 1000)))

                     f.OpenFileDialog1.FileName = data
                     f.DataBrowseButton.PerformClick()
                     Application.DoEvents()
                     Assert.Equal(data, Launch_Wizard.NowSelectedFileNameData)
                     Assert.Equal({data}, Entries(f.SelectDataFileCombo))
                     Dim withData = Cs(progSum + AreaSum(15360, {255}, Tuple.Create(0, Bytes(9, 500))) + &H1FE00)
                     Assert.Equal("FFFF:FFFF:" & withData, f.ChecksumLabel.Text)

                     f.OpenFileDialog1.FileName = cust
                     f.CustBrowseButton.PerformClick()
                     Application.DoEvents()
                     Assert.Equal(cust, Launch_Wizard.NowSelectedFileNameCustom)
                     Assert.Equal({cust}, Entries(f.SelectCustInfoCombo))
                     ' The customer file's first four bytes replace FFFF:FFFF, while the sum of
                     ' program and data is unchanged.
                     Assert.Equal("1234:5678:" & withData, f.ChecksumLabel.Text)
                     Assert.Equal({&HA5, &H5A}, Launch_Wizard.NowTriming.Take(2).Select(Function(x) CInt(x)).ToArray())
                     Assert.Empty(Messages)

                     ' A typed path that is not there is refused with its message, and the model
                     ' and version go back to those of no file.
                     TypeEnter(f.SelectCustInfoCombo, Path.Combine(folder, "none.bin"))
                     Assert.Equal({" Custom Info File not found !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameCustom)
                     ' Refusing the missing file brings the label back to FFFF:FFFF while the
                     ' program and data sums stay.
                     Assert.Equal("FFFF:FFFF:" & withData, f.ChecksumLabel.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub DataAndCustomerFilesTooLargeAreRefused()
        Dim folder = NewFolder()
        Dim data = Path.Combine(folder, "data.bin")
        ' One byte over the 15360-byte data flash of this part and size.
        File.WriteAllBytes(data, Bytes(0, 15361))
        Dim cust = Path.Combine(folder, "cust.bin")
        ' The eight-byte customer file of the previous test loads; nine bytes is refused.
        File.WriteAllBytes(cust, Bytes(0, 9))
        InWindow(Sub(f)
                     PickFL32TT16(f)
                     TypeEnter(f.SelectDataFileCombo, data)
                     Assert.Equal({"Data File larger than memory size !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameData)

                     Messages.Clear()
                     TypeEnter(f.SelectCustInfoCombo, cust)
                     Assert.Equal({"Customer Information File larger than memory size !! "}, Messages)
                 End Sub)
    End Sub

    <Fact>
    Public Sub LockChecksChangeWhatTheNextRunUses()
        InWindow(Sub(f)
                     ' DC6688FST has a data flash that can be locked.
                     PickPart(f, "DC6688", "DC6688FST", "DC6688F30ST/STT/STE")
                     Assert.True(f.DataLockCheckBox.Enabled)

                     f.ProgLockCheckBox.Checked = True
                     f.DataLockCheckBox.Checked = True
                     ' Each check box writes its state at once, as the text True or False.
                     Assert.Equal("True", Launch_Wizard.NowSelectProgramLock)
                     Assert.Equal("True", Launch_Wizard.NowSelectDataLock)
                     f.DataLockCheckBox.Checked = False
                     Assert.Equal("False", Launch_Wizard.NowSelectDataLock)
                 End Sub)
    End Sub

    <Fact>
    Public Sub FlashSizeDecidesTheProgramSpaceAndWhetherADataFileApplies()
        Dim folder = NewFolder()
        Dim prog = Path.Combine(folder, "prog.bin")
        ' 2561 bytes is one byte over 2.5 KB (2560), so it fits 3 KB but not 2.5 KB.
        File.WriteAllBytes(prog, Bytes(0, 2561))
        Dim data = Path.Combine(folder, "data.bin")
        ' 28 KB of data fills exactly what 3 KB of program leaves of the 31 KB, so it no longer
        ' fits once the program takes 3.5 KB.
        File.WriteAllBytes(data, Bytes(0, 28 * 1024))
        InWindow(Sub(f)
                     PickPart(f, "DC6688", "DC6688FLT", "DC6688FL32TT")
                     Pick(f.SelectProgSizeCombo, "2.5")
                     ' The label as it reads with no files loaded, to compare against once all
                     ' files are dropped.
                     Dim blank = f.ChecksumLabel.Text
                     Assert.True(f.DataFilePanel.Enabled)
                     TypeEnter(f.SelectProgFileCombo, prog)
                     Assert.Equal({"Program File larger than memory size !! "}, Messages)

                     Messages.Clear()
                     Pick(f.SelectProgSizeCombo, "3")
                     TypeEnter(f.SelectProgFileCombo, prog)
                     TypeEnter(f.SelectDataFileCombo, data)
                     Assert.Empty(Messages)
                     Assert.Equal(prog, Launch_Wizard.NowSelectedFileNameProgram)

                     ' A size the chosen files no longer fit drops them, data and program alike.
                     Pick(f.SelectProgSizeCombo, "3.5")
                     ' Only the data file is dropped here; the 2561-byte program still fits 3.5
                     ' KB.
                     Assert.Equal({"Data File larger than memory size !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameData)
                     Assert.Equal("", f.SelectDataFileCombo.Text)
                     Messages.Clear()
                     Pick(f.SelectProgSizeCombo, "2.5")
                     ' Back at 2.5 KB the program file no longer fits; the data file is already
                     ' gone, so only one message appears.
                     Assert.Equal({"Program File larger than memory size !! "}, Messages)
                     Assert.Equal("", Launch_Wizard.NowSelectedFileNameProgram)
                     Assert.Equal("", f.SelectProgFileCombo.Text)
                     ' With both files dropped the label returns to its no-file text.
                     Assert.Equal(blank, f.ChecksumLabel.Text)

                     ' The whole flash for the program leaves no data flash.
                     Pick(f.SelectProgSizeCombo, "31")
                     Assert.False(f.DataFilePanel.Enabled)
                     Assert.Equal(0, Launch_Wizard.NowDataSize)
                 End Sub)
    End Sub

    <Fact>
    Public Sub AnotherPartTakesItsDevicesDefaultFrequency()
        InWindow(Sub(f)
                     PickPart(f, "DC6688", "DC6688FLT", "DC6688FL96TE/TET")
                     Pick(f.SelectSLBoardCombo, "DCT-SLP Rev3.3")
                     ' This part's list offers 16.000.
                     Assert.Contains(" 16.000 ", Entries(f.SelectFreqCombo))
                     Pick(f.SelectFreqCombo, " 16.000 ")
                     Assert.Equal(16.0F, Launch_Wizard.NowSelectWhichFrequency)

                     ' The board is kept; the frequency follows the new part's list.
                     Pick(f.SelectPartNoCombo, "DC6688FL32TT")
                     Assert.Equal("DCT-SLP Rev3.3", f.SelectSLBoardCombo.Text)
                     ' Choosing another part refills the frequency list from that part, keeps the
                     ' board, and selects the only entry.
                     Assert.Equal({" 12.000 "}, Entries(f.SelectFreqCombo))
                     Assert.Equal(" 12.000 ", f.SelectFreqCombo.Text)
                     Assert.Equal(12.0F, Launch_Wizard.NowSelectWhichFrequency)
                 End Sub)
    End Sub

End Class
