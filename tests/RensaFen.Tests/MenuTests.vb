Imports System.IO
Imports System.Reflection
Imports RensaFen

''' <summary>
''' The main window's menus and dialogs: project and production files, operating modes, help,
''' about, log-in and the board tools, driven as a user drives them in the window Main opens.
''' </summary>
Public Class MenuTests

    ''' <summary>
    ''' The folder holding the assembly that defines OnePageConfig. InWindow creates SETTINGS.TXT
    ''' and develop.tmp here, and the board tests create board_eeprom.txt here, so every one of
    ''' these files sits next to the program that reads it.
    ''' </summary>
    Private Shared ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(OnePageConfig).Assembly.Location)
    ''' <summary>
    ''' This is the Documents folder plus two fixed subfolders. The Help and extract tests build the
    ''' paths they expect explorer.exe to receive from it: the yearly Log folder and
    ''' TempC\Line1.dcx.
    ''' </summary>
    Private Shared ReadOnly Docs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Evririx", "SLP")
    ''' <summary>
    ''' These binding flags reach non-public instance members by reflection. Here that means
    ''' CommonDialog's form field, FileDialog's combo box and button fields, Control.OnKeyDown and
    ''' LinkLabel.OnLinkClicked.
    ''' </summary>
    Private Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Starts the program through Main with a fresh SETTINGS.TXT (and the develop account when
    ''' asked), runs body in the window once it shows, then closes it.
    ''' </summary>
    Private Sub InWindow(body As Action(Of OnePageConfig), Optional develop As Boolean = False)
        ' SETTINGS.TXT is deleted before Main runs, so each window starts without saved choices.
        ' That is why a fresh window shows "-Please Select-" and an empty import list.
        Dim settings = Path.Combine(ExeDir, "SETTINGS.TXT")
        Dim marker = Path.Combine(ExeDir, "develop.tmp")
        File.Delete(settings)
        ' The marker is written only when develop is True. With develop:=True the log-in test
        ' expects the " - Test version! not MP" title suffix and a visible SLP_USB_PI item. The
        ' other tests expect the plain title.
        If develop Then File.WriteAllText(marker, "")
        ' Each start is a new process, which /P and /EMT runs of other tests in this one do not
        ' leave: they clear the title's program name.
        Public1.MainTitle = "SLP.exe"
        Try
            ' The shown-handler is registered before Main is called, so it is already waiting when
            ' the OnePageConfig window first appears. Body therefore runs against the live window
            ' that Main opened.
            Ui.Run(Sub()
                       WhenShown(Of OnePageConfig)(Sub(f)
                                                        body(f)
                                                    End Sub)
                       ISP_MAIN_.Main()
                   End Sub)
        Finally
            ' This cleanup runs in Finally, so it happens even when an assertion inside body
            ' throws. File.Delete does not throw for a missing file, so deleting the marker is
            ' harmless when develop was False.
            File.Delete(settings)
            File.Delete(marker)
        End Try
    End Sub

    ''' <summary>Types the name into the file dialog the program opens next and presses its button.</summary>
    Private Sub Choose(dlg As FileDialog, name As String)
        ' The dialog's private form field is read up front. Choose is called before the button
        ' that opens the dialog, so the timer below has to wait for that form to become visible
        ' before it can act.
        Dim form = CType(GetType(CommonDialog).GetField("form", Hidden).GetValue(dlg), Form)
        Dim tm As New Timer With {.Interval = 50}
        ' Answer is reset to None here. It is set to OK only after the name has been typed and the
        ' open/save button pressed inside the running dialog.
        Ui.Answer = DialogResult.None
        AddHandler tm.Tick, Sub()
                                ' Ticks that arrive before the dialog shows simply return and
                                ' leave the timer running, polling every 50 ms. The first tick
                                ' that finds the dialog visible stops the timer, so the name is
                                ' entered exactly once.
                                If Not form.Visible Then Return
                                tm.Stop()
                                ' The dialog's own file-name combo box gets the text and its
                                ' open/save button is clicked. The dialog accepts the name through
                                ' its normal path, just as if a user had typed it.
                                CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dlg), ComboBox).Text = name
                                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dlg), Button).PerformClick()
                                Ui.Answer = DialogResult.OK
                            End Sub
        tm.Start()
    End Sub

    Private Sub Press(f As Form, keys As Keys)
        ' OnKeyDown is invoked directly on the form with the given keys, for example Keys.Control
        ' Or Keys.L, so the form's shortcut handling runs without real keyboard input. DoEvents
        ' then lets any windows or updates it queued appear before the caller asserts.
        GetType(Control).GetMethod("OnKeyDown", Hidden).Invoke(f, {New KeyEventArgs(keys)})
        Application.DoEvents()
    End Sub

    Private Function NewFolder(name As String) As String
        ' Each call gets a new folder: the temp path, then "rensafen-menu-" plus a 32-digit GUID
        ' in "N" format, then name. Tests that reuse names such as "out" or "ft" therefore never
        ' share files. CreateDirectory also creates the GUID level.
        Dim d = Path.Combine(Path.GetTempPath(), "rensafen-menu-" & Guid.NewGuid().ToString("N"), name)
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>A program, a data and a customer information file for DC6688F16SE/SET.</summary>
    Private Function SourceFiles() As String
        Dim src = NewFolder("src")
        ' Writes two small HEX text files and a six-byte binary. PickProject loads all three, and
        ' the expected firmware ID in Chosen depends on their exact contents.
        File.WriteAllText(Path.Combine(src, "prog.hex"), ":0400000001020304F2" & vbCrLf & ":00000001FF" & vbCrLf)
        File.WriteAllText(Path.Combine(src, "data.hex"), ":0200000055AAFF" & vbCrLf & ":00000001FF" & vbCrLf)
        File.WriteAllBytes(Path.Combine(src, "cust.bin"), {&H12, &H34, &H0, &H1, &HAB, &HCD})
        Return src
    End Function

    Private Sub PickProject(f As OnePageConfig, src As String)
        ' These are picked in the same order Choices reads them back. The frequency text keeps its
        ' surrounding spaces because Chosen expects " 12.000 " exactly.
        Pick(f.SelectFamilyCombo, "DC6688")
        Pick(f.SelectDeviceCombo, "DC6688FSE")
        Pick(f.SelectPartNoCombo, "DC6688F16SE/SET")
        Pick(f.SelectSLBoardCombo, "DC6688SLP-USB Rev3.2")
        Pick(f.SelectFreqCombo, " 12.000 ")
        ' Each browse button takes the name preset in OpenFileDialog1.FileName. Setting it before
        ' every click is what makes each button receive its own file.
        f.OpenFileDialog1.FileName = Path.Combine(src, "prog.hex")
        f.ProgBrowseButton.PerformClick()
        f.OpenFileDialog1.FileName = Path.Combine(src, "data.hex")
        f.DataBrowseButton.PerformClick()
        f.OpenFileDialog1.FileName = Path.Combine(src, "cust.bin")
        f.CustBrowseButton.PerformClick()
        ' DoEvents lets the browse handlers finish their updates before callers read the combos
        ' and the checksum label.
        Application.DoEvents()
    End Sub

    ''' <summary>Family, device, part, board, frequency, the three files and the firmware ID.</summary>
    Private Function Choices(f As OnePageConfig) As String()
        ' The order must match Chosen entry for entry, because the tests compare the two arrays as
        ' a whole. The last entry is the firmware ID shown in ChecksumLabel.
        Return {f.SelectFamilyCombo.Text, f.SelectDeviceCombo.Text, f.SelectPartNoCombo.Text, f.SelectSLBoardCombo.Text, f.SelectFreqCombo.Text,
                f.SelectProgFileCombo.Text, f.SelectDataFileCombo.Text, f.SelectCustInfoCombo.Text, f.ChecksumLabel.Text}
    End Function

    Private Function Chosen(src As String) As String()
        ' These are the values a window holds after PickProject(src). Entries 5 to 7 are full
        ' paths; the production test replaces them with bare file names.
        Return {"DC6688", "DC6688FSE", "DC6688F16SE/SET", "DC6688SLP-USB Rev3.2", " 12.000 ",
                Path.Combine(src, "prog.hex"), Path.Combine(src, "data.hex"), Path.Combine(src, "cust.bin"), "1234:0001:BC0E"}
    End Function

    Private Function ImportList(f As OnePageConfig) As String()
        ' The first two drop-down items of LoadButton are skipped, so only the import list
        ' remains. After one import of Demo.dcx the result is {that path}, and DropDownItems(2) is
        ' that same entry.
        Return f.LoadButton.DropDownItems.Cast(Of ToolStripItem).Skip(2).Select(Function(x) x.Text).ToArray()
    End Function

    Private Sub Import(f As OnePageConfig, file As String)
        ' LoadMenuItem reads the preset FileName, the same way the browse buttons do. DoEvents
        ' lets the load finish before assertions.
        f.OpenFileDialog1.FileName = file
        f.LoadMenuItem.PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub ExportProduction(f As OnePageConfig, dcmp As String)
        ' The production-file export item writes to the name preset in SaveFileDialog1.FileName.
        f.SaveFileDialog1.FileName = dcmp
        f.ProductionFileToolStripMenuItem.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Puts recording stand-ins first on PATH: explorer.exe, and the browser under the names Mono
    ''' runs for the addresses the program opens. Returns the log explorer.exe appends "$0 $*" to,
    ''' and the browser what stubs/path/xdg-open prints for its name.
    ''' </summary>
    Private Function RecordCalls() As String
        ' The folder name is fixed, not per test, so PATH only needs this prefix once per process.
        ' The StartsWith check below keeps repeated calls from stacking the same entry.
        Dim bin = Path.Combine(Path.GetTempPath(), "rensafen-menu-path")
        Dim log = Path.Combine(bin, "calls.log")
        ' The browser script is resolved five folder levels up from ExeDir, into stubs/path. Every
        ' non-explorer script sources it.
        Dim browser = Path.GetFullPath(Path.Combine(ExeDir, "../../../../../stubs/path/xdg-open"))
        For Each name In {"explorer.exe", "https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual.htm",
                          "https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual_Supplementary.htm", "https://downloads.example/TechDoc/RedirectLink/SLP.htm"}
            ' The address names contain slashes, so bin & "/" & name produces nested folders. That
            ' is why CreateDirectory runs on the script's parent before the write.
            Dim script = bin & "/" & name
            IO.Directory.CreateDirectory(Path.GetDirectoryName(script))
            ' The explorer.exe script appends "$0 $*", meaning its own path followed by its
            ' arguments. The others source the browser script and append its output. Both write to
            ' the same log.
            File.WriteAllText(script, "#!/bin/sh" & vbLf & If(name = "explorer.exe", "echo ""$0 $*""", ". """ & browser & """") & " >> """ & log & """" & vbLf)
            ' WaitForExit makes sure each script is executable before any test action can launch
            ' it.
            Process.Start("chmod", "+x """ & script & """").WaitForExit()
        Next
        Dim pathVar = Environment.GetEnvironmentVariable("PATH")
        If Not pathVar.StartsWith(bin) Then Environment.SetEnvironmentVariable("PATH", bin & ":" & pathVar)
        ' The log is removed after setup, so Calls sees only lines appended by the current test's
        ' clicks.
        File.Delete(log)
        Return log
    End Function

    Private Function Calls(log As String, count As Integer) As String()
        ' The scripts run as separate processes and may append late. This polls up to 50 times,
        ' 100 ms apart, about five seconds in all, for at least count lines, then returns whatever
        ' is there.
        For i = 1 To 50
            If File.Exists(log) AndAlso File.ReadAllLines(log).Length >= count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim bin = Path.GetDirectoryName(log) & "/"
        ' The bin prefix is stripped so "$0" reads as a bare name. For example,
        ' ".../rensafen-menu-path/explorer.exe /select,X" becomes "explorer.exe /select,X". A log
        ' that is missing yields an empty array, so the test fails on the comparison rather than
        ' throwing.
        Return If(File.Exists(log), File.ReadAllLines(log).Select(Function(l) l.Replace(bin, "")).ToArray(), {})
    End Function

    <Fact>
    Public Sub ExportedProjectImportsIntoAFreshWindowAndLoadsAgainFromTheImportList()
        Dim src = SourceFiles()
        Dim folder = NewFolder("Demo")
        InWindow(Sub(f)
                     PickProject(f, src)
                     f.SaveFolderDialog.SelectedPath = folder
                     ' The project is exported into the chosen folder. The assertions below show
                     ' the folder name Demo becomes Demo.dcx, and the three source files are
                     ' copied beside it.
                     f.ProjectFileToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                 End Sub)
        Assert.Empty(Messages)
        ' Ordinal ordering puts "Demo.dcx" first because 'D' (0x44) sorts before the lowercase 'c'
        ' (0x63) of "cust.bin".
        Assert.Equal({"Demo.dcx", "cust.bin", "data.hex", "prog.hex"}, IO.Directory.GetFiles(folder).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal))
        Assert.Equal(File.ReadAllBytes(Path.Combine(src, "prog.hex")), File.ReadAllBytes(Path.Combine(folder, "prog.hex")))
        Dim project = File.ReadAllLines(Path.Combine(folder, "Demo.dcx"))
        ' The project is laid out as label lines each followed by a value line. Array.IndexOf
        ' finds the label, and +1 gives its value.
        Assert.Equal("Version:5.1.0", project(0))
        Assert.Equal("DC6688F16SE/SET", project(Array.IndexOf(project, "Part No:") + 1))

        Dim dcx = Path.Combine(folder, "Demo.dcx")
        ' The same project as an older build, 7.0.10, saved it.
        Dim older = Path.Combine(folder, "Older.dcx")
        Dim saved = Array.IndexOf(project, "SLP Version:") + 1
        ' Only the value line after "SLP Version:" is replaced. The result is written as UTF-16,
        ' and later in this test it imports with the same choices as Demo.dcx.
        File.WriteAllLines(older, project.Select(Function(l, i) If(i = saved, "7.0.10", l)), Text.Encoding.Unicode)
        InWindow(Sub(f)
                     Assert.Empty(ImportList(f))
                     Assert.Equal("-Please Select-", f.SelectFamilyCombo.Text)
                     Import(f, dcx)
                     Assert.Equal(Chosen(src), Choices(f))
                     Assert.Equal({dcx}, ImportList(f))

                     Pick(f.SelectFamilyCombo, "DC6288")
                     ' Cancelled, the open dialog loads nothing.
                     Ui.Answer = DialogResult.Cancel
                     f.LoadMenuItem.PerformClick()
                     Ui.Answer = DialogResult.OK
                     Assert.Equal("DC6288", f.SelectFamilyCombo.Text)
                     ' This entry comes from the earlier import of Demo.dcx. Clicking it reloads
                     ' the project over the DC6288 family picked by hand.
                     f.LoadButton.DropDownItems(2).PerformClick()
                     Application.DoEvents()
                     Assert.Equal(Chosen(src), Choices(f))
                     Assert.Empty(Messages)

                     File.Delete(dcx)
                     ' The list entry still points at the deleted file. Clicking it leaves exactly
                     ' one message, which stays the only one through the next import.
                     f.LoadButton.DropDownItems(2).PerformClick()
                     Assert.Equal({" Project File not found !! "}, Messages)

                     Pick(f.SelectFamilyCombo, "DC6288")
                     ' Importing the file saved with the older version number restores the same
                     ' choices and adds no further message.
                     Import(f, older)
                     Assert.Equal(Chosen(src), Choices(f))
                     Assert.Equal({" Project File not found !! "}, Messages)
                 End Sub)
    End Sub

    ''' <summary>A 4.9.0 project is old: OpenProject2 asks where its files are before it loads.</summary>
    <Fact>
    Public Sub OldProjectAsksWhetherItsFilesComeFromTheSavedPathsOrItsFolder()
        Dim folder = NewFolder("old")
        ' Only prog.hex exists in the project folder. The saved path "/moved/away/prog.hex" does
        ' not exist, so the assertion on the file path shows which radio button was used.
        File.Copy(Path.Combine(SourceFiles(), "prog.hex"), Path.Combine(folder, "prog.hex"))
        Dim dcx = Path.Combine(folder, "Old.dcx")
        ' The frequency value "8" comes back in the combo as " 8.000 ", in the same three-decimal,
        ' space-padded form as " 12.000 ".
        File.WriteAllLines(dcx, {"Version:4.9.0", "", "Family:", "DC6688", "", "Device:", "DC6688FSE", "", "Part No:", "DC6688F16SE/SET", "", "Program Flash Size:", "", "",
                                 "ISP Board:", "DC6688SLP-USB Rev3.2", "", "Input Oscillator Frequency:", "8", "", "Program Flash Memory:", "/moved/away/prog.hex", "",
                                 "Unused Bytes Filled Value (Program Flash Memory): ", "1", "", "Data Flash Memory:", "", "", "Unused Bytes Filled Value (Data Flash Memory): ", "1", "",
                                 "Input Customer Information:", ""}, Text.Encoding.Unicode)
        Dim asked As String = Nothing
        InWindow(Sub(f)
                     WhenShown(Of OpenProject2)(Sub(d)
                                                    ' This records the dialog title and whether the
                                                    ' stored-path option is checked on arrival. It then
                                                    ' switches to the project folder and confirms, and
                                                    ' the file path is resolved inside folder.
                                                    asked = d.Text & ": " & d.StoredPathRadio.Checked
                                                    d.ProjectFolderRadio.Checked = True
                                                    d.OKButton.PerformClick()
                                                End Sub)
                     Import(f, dcx)
                     Assert.Equal("Open Project (Version 4.9.0): True", asked)
                     Assert.Equal({"DC6688", "DC6688FSE", "DC6688F16SE/SET", "DC6688SLP-USB Rev3.2", " 8.000 "}, Choices(f).Take(5))
                     Assert.Equal(Path.Combine(folder, "prog.hex"), f.SelectProgFileCombo.Text)
                     Assert.Equal({dcx}, ImportList(f))
                 End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub ProjectOfAPartThisBuildDoesNotKnowShowsTheDownloadLink()
        Dim log = RecordCalls()
        Dim dcx = Path.Combine(NewFolder("new"), "New.dcx")
        File.WriteAllLines(dcx, {"Version:5.1.0", "", "Family:", "DC6688", "", "Device:", "DC6688FSE", "", "Part No:", "DC6688F99SE", "", "SLP Version:", "7.1.0"}, Text.Encoding.Unicode)
        Dim box As String() = Nothing
        InWindow(Sub(f)
                     WhenShown(Of NewMsgBox)(Sub(d)
                                                 box = {d.Text, d.MessageLabel.Text, d.LinkLabel1.Text}
                                                 ' OnLinkClicked is invoked with the label's first
                                                 ' link, so the link's click handler runs as if the
                                                 ' user had clicked it. The log then shows the
                                                 ' download address being opened.
                                                 GetType(LinkLabel).GetMethod("OnLinkClicked", Hidden).Invoke(d.LinkLabel1, {New LinkLabelLinkClickedEventArgs(d.LinkLabel1.Links(0))})
                                             End Sub)
                     Import(f, dcx)
                     ' Refusing the unknown part leaves the window unloaded, and the file is not
                     ' added to the import list.
                     Assert.Equal("-Please Select-", f.SelectFamilyCombo.Text)
                     Assert.Empty(ImportList(f))
                 End Sub)
        Assert.Equal({"Checking Config...", "Existing software SLP version do not support new parts in this production file!" & vbCrLf & "Please download Evririx latest software SLP", "Click here to open the download website"}, box)
        Assert.Equal({"browser: open https://downloads.example/TechDoc/RedirectLink/SLP.htm"}, Calls(log, 1))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub ProductionFileImportsInProductionModeFromItsOwnUnpackedFiles()
        Dim src = SourceFiles()
        Dim dcmp = Path.Combine(NewFolder("out"), "Line1.dcmp")
        Dim info As String = Nothing
        InWindow(Sub(f)
                     PickProject(f, src)
                     ' The export runs in Software Development mode. The window then switches to
                     ' Production mode before importing the file it just wrote.
                     ExportProduction(f, dcmp)
                     f.ProductionToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                     Import(f, dcmp)

                     ' Importing unpacks the production file into the temp folder's TempB. The
                     ' combos show bare file names, while NowSelectedFileNameProgram holds the
                     ' full unpacked path.
                     Dim unpacked = Path.Combine(Path.GetTempPath(), "Evririx", "SLP", "TempB")
                     Dim expected = Chosen(unpacked)
                     expected(5) = "prog.hex" : expected(6) = "data.hex" : expected(7) = "cust.bin"
                     Assert.Equal(expected, Choices(f))
                     Assert.Equal(Path.Combine(unpacked, "prog.hex"), Launch_Wizard.NowSelectedFileNameProgram)
                     Assert.Equal(File.ReadAllBytes(Path.Combine(src, "data.hex")), File.ReadAllBytes(Path.Combine(unpacked, "data.hex")))
                     ' In Production mode without the develop marker, the program combo is locked
                     ' and the extract item stays unavailable.
                     Assert.False(f.SelectProgFileCombo.Enabled)
                     Assert.False(f.ExtractFirmwareFileTS.Available)

                     WhenShown(Of File_Inform)(Sub(d) info = d.FmRichTextBox1.Text)
                     f.FirmwareFileInformationTS.PerformClick()
                 End Sub)
        Assert.Empty(Messages)
        ' The .dcmp signature and its version 2.0 (file names in UTF-16).
        Assert.Equal("AAAAAA0020", BitConverter.ToString(File.ReadAllBytes(dcmp), 0, 5).Replace("-", ""))
        ' The information text is split on LF and trailing CR is trimmed. Its first two lines are
        ' the label and the bare program name, not a full path.
        Assert.Equal({"Program File:", "prog.hex"}, info.Split(ChrW(10)).Take(2).Select(Function(l) l.TrimEnd(ChrW(13))))
    End Sub

    <Fact>
    Public Sub DamagedProductionFileIsRefused()
        Dim dcmp = Path.Combine(NewFolder("out"), "Line1.dcmp")
        InWindow(Sub(f)
                     PickProject(f, SourceFiles())
                     ExportProduction(f, dcmp)
                     Dim bytes = File.ReadAllBytes(dcmp)
                     ' XOR with 1 flips only the lowest bit of the last byte, so the file differs
                     ' from the exported one by a single bit. That is enough for the import to
                     ' refuse it and load nothing.
                     bytes(bytes.Length - 1) = bytes(bytes.Length - 1) Xor &H1
                     File.WriteAllBytes(dcmp, bytes)
                     f.ProductionToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                     Import(f, dcmp)
                     Assert.Equal({"File Corrupted!"}, Messages)
                     Assert.Equal("-Please Select-", f.SelectFamilyCombo.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub OperatingModesChangeTheTitleAndWhatCanBeChanged()
        InWindow(Sub(f)
                     Assert.Equal("SLP.exe [Software Development]", f.Text)
                     PickProject(f, SourceFiles())
                     ' The port count is set to 4 before switching modes. The assertions below
                     ' show it survives the switch while the project choices are cleared.
                     Pick(f.NumSLPortCombo, "4")

                     f.ProductionToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                     Assert.Equal("SLP.exe [Production]", f.Text)
                     Assert.True(f.ProductionToolStripMenuItem.Checked)
                     Assert.False(f.SelectDeviceBox.Enabled)
                     Assert.False(f.SelectFreqBox.Enabled)
                     Assert.False(f.SaveButton2.Enabled)
                     ' The choices come from SETTINGS-TEMPLATE.TXT, the devices from SETTINGS.TXT.
                     Assert.Equal("-Please Select-", f.SelectFamilyCombo.Text)
                     Assert.Equal("", f.SelectProgFileCombo.Text)
                     Assert.Equal("4", f.NumSLPortCombo.Text)

                     ' Switching back re-enables the device and frequency boxes and SaveButton2,
                     ' and checks the other menu item.
                     f.SoftwareDevelopmentToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                     Assert.Equal("SLP.exe [Software Development]", f.Text)
                     Assert.True(f.SoftwareDevelopmentToolStripMenuItem.Checked)
                     Assert.True(f.SelectDeviceBox.Enabled)
                     Assert.True(f.SelectFreqBox.Enabled)
                     Assert.True(f.SaveButton2.Enabled)
                 End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub HelpOpensTheLogFolderAndTheManualsAndListsTheFirmwareFiles()
        Dim log = RecordCalls()
        Dim src = SourceFiles()
        Dim info As String = Nothing
        InWindow(Sub(f)
                     f.DownloadRecord.PerformClick()
                     f.UserManualA.PerformClick()
                     f.SupplementA.PerformClick()
                     PickProject(f, src)
                     WhenShown(Of File_Inform)(Sub(d) info = d.FmRichTextBox1.Text)
                     f.FirmwareFileInformationTS.PerformClick()
                 End Sub)
        Assert.Empty(Messages)
        ' The three scripts may append in any order, so both sides are sorted ordinally.
        ' "browser..." sorts before "explorer...", and the log path ends in the current year's
        ' folder.
        Assert.Equal({"browser: open https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual.htm",
                      "browser: open https://www.evririx.example/TechDoc/RedirectLink/SLP_Manual_Supplementary.htm",
                      "explorer.exe /select," & Path.Combine(Docs, "Log", CStr(Date.Today.Year))}, Calls(log, 3).OrderBy(Function(x) x, StringComparer.Ordinal))
        Dim lines As New List(Of String)
        ' Each "label|name" entry splits into a label and a file name. It adds five expected
        ' lines: label, full path, Created, Modified and a blank line. Three files give fifteen
        ' lines, compared with CR removed.
        For Each kind In {"Program File:|prog.hex", "Data File:|data.hex", "Custom Info:|cust.bin"}
            Dim file = Path.Combine(src, kind.Split("|"c)(1))
            lines.AddRange({kind.Split("|"c)(0), file, "Created: " & IO.File.GetCreationTime(file).ToString(), "Modified: " & IO.File.GetLastWriteTime(file).ToString(), ""})
        Next
        Assert.Equal(String.Join(vbLf, lines), info.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub ExtractFirmwareFileShowsTheUnpackedProjectOfTheLastProductionFile()
        Dim log = RecordCalls()
        Dim dcmp = Path.Combine(NewFolder("out"), "Line1.dcmp")
        InWindow(Sub(f)
                     PickProject(f, SourceFiles())
                     ExportProduction(f, dcmp)
                     f.ProductionToolStripMenuItem.PerformClick()
                     Application.DoEvents()
                     ' The extract item appears only after a production file is imported, even
                     ' with the develop marker present.
                     Assert.False(f.ExtractFirmwareFileTS.Available)
                     Import(f, dcmp)
                     Assert.True(f.ExtractFirmwareFileTS.Available)
                     f.ExtractFirmwareFileTS.PerformClick()
                 End Sub, develop:=True)
        Assert.Empty(Messages)
        ' The selected path is TempC in the Documents subfolder, with the project named after the
        ' production file's base name, Line1.
        Assert.Equal({"explorer.exe /select," & Path.Combine(Docs, "TempC", "Line1.dcx")}, Calls(log, 1))
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutBox()
        Dim box As String() = Nothing
        InWindow(Sub(f)
                     WhenShown(Of frmAbout)(Sub(d) box = {d.Text, d.ProductLabel.Text, d.VersionLabel.Text})
                     f.AboutButton.PerformClick()
                 End Sub)
        Assert.Equal({"About RensaFen", "RensaFen", "Version 7.1.0"}, box)
    End Sub

    <Fact>
    Public Sub LogInTakesGuestWithAnEmptyNameAndRefusesANameNotAmongTheAccounts()
        Dim tries As New List(Of String)
        InWindow(Sub(f)
                     ' With the develop marker the title carries the test-version suffix and the
                     ' SLP_USB_PI item is shown. The log-in below removes both.
                     Assert.Equal("SLP.exe [Software Development] - Test version! not MP", f.Text)
                     Assert.True(f.SLP_USB_PI.Visible)
                     WhenShown(Of frmLogin)(Sub(d)
                                                d.txtUser.Text = "someone"
                                                ' After these two clicks with an unknown name, two
                                                ' "Wrong Username!" messages are recorded and the
                                                ' dialog stays open. Clicking Command1 with an empty
                                                ' name then closes it.
                                                d.Command2.PerformClick()
                                                d.Command1.PerformClick()
                                                tries.Add(String.Join("|", Messages) & ", open: " & d.Visible)
                                                d.txtUser.Text = ""
                                                d.Command1.PerformClick()
                                                tries.Add("guest, open: " & d.Visible)
                                            End Sub)
                     ' Ctrl+L opens the log-in dialog through the form's key handling. The handler
                     ' above answers it before the assertions run.
                     Press(f, Keys.Control Or Keys.L)
                     Assert.Equal("SLP.exe [Software Development]", f.Text)
                     Assert.False(f.SLP_USB_PI.Visible)
                     Assert.Equal("", frm_login.Account)
                 End Sub, develop:=True)
        Assert.Equal({"Wrong Username!|Wrong Username!, open: True", "guest, open: False"}, tries)
    End Sub

    <Fact>
    Public Sub CtrlTAndCtrlYShowTheirOptions()
        InWindow(Sub(f)
                     ' The values come in Visible/Checked pairs for the three options. Ctrl+T
                     ' shows only the first, checked; Ctrl+Y hides it and shows the other two,
                     ' both checked.
                     Dim options = Function() {f.GenTmpCheckBox.Visible, f.GenTmpCheckBox.Checked, f.OwTmpCheckBox.Visible, f.OwTmpCheckBox.Checked, f.UFFFFFFFF_CheckBox.Visible, f.UFFFFFFFF_CheckBox.Checked}
                     Press(f, Keys.Control Or Keys.T)
                     Assert.Equal({True, True, False, False, False, False}, options())
                     Press(f, Keys.Control Or Keys.Y)
                     Assert.Equal({False, False, True, True, True, True}, options())
                 End Sub)
    End Sub

    <Fact>
    Public Sub ProductionInitializationWritesTheBoardIDAndReadsItBack()
        Dim eeprom = Path.Combine(ExeDir, "board_eeprom.txt")
        ' The file is removed before the run so it starts empty, and it is removed again in
        ' Finally even when an assertion fails.
        File.Delete(eeprom)
        Dim boards As String() = Nothing
        Dim log As String = Nothing
        Dim written As String = Nothing
        Try
            InWindow(Sub(f)
                         WhenShown(Of MiscCtrlA)(Sub(d)
                                                     boards = Entries(d.BoardCombo)
                                                     ' Index 2 is the third entry of the list asserted
                                                     ' below. Running initialization writes "/S:FFFF" to
                                                     ' the file and logs two "Done" steps.
                                                     d.BoardCombo.SelectedIndex = 2
                                                     d.RunButton.PerformClick()
                                                     log = d.MiscRichTextBox1.Text
                                                 End Sub)
                         f.SLP_USB_PI.PerformClick()
                     End Sub, develop:=True)
            written = File.ReadAllText(eeprom)
        Finally
            File.Delete(eeprom)
        End Try
        Assert.Equal({"DCT-SLP Rev3.3 (DC190601)", "DC6688SLP-USB Rev3.2 (DC190601)", "DC6688SLP-USB Rev3.2 (DC150601)", "DC6688SLP-USB Rev3.1 (DC190601)",
                      "DC6688SLP-USB Rev3.0 (DC190601)", "DC6688SLP-USB Rev2.0 (DC190601)"}, boards)
        Assert.Equal("0) Program ID. . .Done !!" & vbLf & "1) Verifying. . .Done !!" & vbLf, log.Replace(vbCr, ""))
        Assert.Equal("/S:FFFF", written)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub FactoryTestingListsTheSettingFileAndReadsTheBoardSubID()
        ' A board whose USB memory holds the sub-ID 0200, as the device stand-in keeps it.
        Dim eeprom = Path.Combine(ExeDir, "board_eeprom.txt")
        ' The file is seeded before the window opens. The test step then reports the sub-ID 0200
        ' read from it.
        File.WriteAllText(eeprom, "/S:0200")
        Dim setting = Path.Combine(NewFolder("ft"), "boards.txt")
        ' Each board is a "Description:" line, then "Serial:", then its serial lines up to a blank
        ' line, with END closing the list. The first board has two serials, the second has one.
        File.WriteAllLines(setting, {"Description:DC6688SLP-USB", "Serial:", "DC190601", "DC150601", "", "Description:DC6688EDP-USB", "Serial:", "DC190601", "", "END"})
        ' A line of twelve boards.
        Dim twelve = Path.Combine(NewFolder("ft"), "line.txt")
        ' Twelve boards, each with one serial built as "DC19060" & i; for example i = 12 gives
        ' "DC1906012".
        File.WriteAllLines(twelve, Enumerable.Range(1, 12).SelectMany(Function(i) {"Description:Board" & i, "Serial:", "DC19060" & i, ""}).Concat({"END"}))
        Dim seen As New List(Of String)
        Try
            InWindow(Sub(f)
                         WhenShown(Of Factory_Test)(Sub(d)
                                                        ' Choose must run before the click that opens the
                                                        ' dialog, because its timer waits for the dialog to
                                                        ' appear and then fills in the name.
                                                        Choose(d.OpenFileDialog1, setting)
                                                        d.SettingButton.PerformClick()
                                                        seen.Add(String.Join("|", Entries(d.DescriptionCombo)))
                                                        Pick(d.DescriptionCombo, "DC6688SLP-USB")
                                                        seen.Add(String.Join("|", Entries(d.SerialCombo)) & ": " & d.SerialCombo.Text)
                                                        Pick(d.DescriptionCombo, "DC6688EDP-USB")
                                                        seen.Add(String.Join("|", Entries(d.SerialCombo)))
                                                        d.TestButton.PerformClick()
                                                        seen.Add(d.FtRichTextBox1.Text.Replace(vbCr, ""))
                                                        ' Loading the second file replaces the description
                                                        ' list, which then holds all twelve boards in file
                                                        ' order.
                                                        Choose(d.OpenFileDialog1, twelve)
                                                        d.SettingButton.PerformClick()
                                                        seen.Add(String.Join("|", Entries(d.DescriptionCombo)))
                                                    End Sub)
                         f.SLP_USB_FT.PerformClick()
                     End Sub, develop:=True)
        Finally
            File.Delete(eeprom)
        End Try
        Assert.Equal({"DC6688SLP-USB|DC6688EDP-USB", "DC190601|DC150601: DC190601", "DC190601", "0) Open Board. . .Done !!" & vbLf & "1) USB Sub-ID. . .0200 Done !!" & vbLf,
                      String.Join("|", Enumerable.Range(1, 12).Select(Function(i) "Board" & i))}, seen)
        Assert.Empty(Messages)
    End Sub

End Class
