Imports System.IO
Imports System.Reflection
Imports System.Text
Imports RensaFen

''' <summary>
''' The device jobs of the main window (Download to SLP, Verify, Read, Erase, Device Info, Custom
''' Info, Erase + Program, File, Verify Progr, Debug), each run through its button against the
''' board stand-in of stubs/, whose state files lie beside the exe. The window opens in the Test
''' layout (develop.tmp beside the exe), which offers the jobs of the chosen board.
''' </summary>
Public Class DeviceJobsTests

    ''' <summary>
    ''' These are the exact item texts the tests select in the window's family, device, part and
    ''' board combos; Choose falls back to Device and Part when a test names no other part.
    ''' </summary>
    Private Const Family As String = "DC6688"
    Private Const Device As String = "DC6688FSE"
    Private Const Part As String = "DC6688F30SE/SET/SEE"
    Private Const Slp As String = "DC6688SLP-USB Rev3.2"
    Private Const Edp As String = "DC6688EDP-USB Rev2.0"
    ' DC6688F30SE: 30 KB of program flash. The SLP board holds its settings and data area below
    ' &H4000 and the program from there; the EDP2 chip takes the 64-byte data flash first.
    Private Const ProgFlash As Integer = 30 * 1024
    ''' <summary>
    ''' Offset of the program in the SLP board's image: the tests skip &amp;H4000 bytes of
    ''' board_slp_chip01.bin, and of the saved image, before comparing the program bytes.
    ''' </summary>
    Private Const SlpImage As Integer = &H4000
    ''' <summary>
    ''' The EDP chip file puts the 64 data bytes before program flash, so after a download it is 64
    ''' + 30720 = 30784 bytes long and the program starts at byte 64.
    ''' </summary>
    Private Const EdpImage As Integer = 64

    ''' <summary>
    ''' The board files (board_*), SETTINGS.TXT, read.tmp, develop.tmp and write6-test.tmp all live
    ''' in the exe's base directory, so the tests create, read and delete them there.
    ''' </summary>
    Private Shared ReadOnly Exe As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A work folder for each process, keyed by its id, holds the generated program images and the
    ''' saved file, apart from the exe's state files.
    ''' </summary>
    Private Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "rensafen-devicejobs-" & Process.GetCurrentProcess().Id)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this reset runs before every Fact and no board
    ''' file carries over from the test before.
    ''' </summary>
    Public Sub New()
        ' A blank board, no last session, no files of an earlier test.
        For Each f In IO.Directory.GetFiles(Exe, "board_*")
            ' File.Delete does not throw when a file is missing, so a first run with nothing to
            ' remove passes through these deletes.
            File.Delete(f)
        Next
        File.Delete(Path.Combine(Exe, "SETTINGS.TXT"))
        File.Delete(Path.Combine(Exe, "read.tmp"))
        ' The work folder is deleted recursively and recreated empty, so a file from an earlier
        ' test can never stand in for a file this test should write.
        If IO.Directory.Exists(Work) Then IO.Directory.Delete(Work, True)
        IO.Directory.CreateDirectory(Work)
        ' A fresh process has no production file open; an earlier test in this one may have.
        Public1.ProjectNameA = ""
    End Sub

    ''' <summary>A program image of n bytes; the seed makes another program.</summary>
    Private Shared Function Program(name As String, n As Integer, seed As Integer) As String
        ' VB array bounds are inclusive, so b(n - 1) gives exactly n bytes.
        Dim b(n - 1) As Byte
        For i = 0 To n - 1
            ' Byte i is (7i + seed) mod 256; with seed 1 the bytes run 1, 8, 15, …. Seed 2 raises
            ' each byte by one, so two images with different seeds differ at every position.
            b(i) = CByte((i * 7 + seed) And &HFF)
        Next
        ' The full path returned here is what Browse presets in the open dialog, and what the day
        ' log is checked for.
        Dim p = Path.Combine(Work, name)
        File.WriteAllBytes(p, b)
        Return p
    End Function

    ''' <summary>The 16-bit sum of the part's program flash, unused bytes FF, as the chip reports it.</summary>
    Private Shared Function Checksum(prog As String, Optional flash As Integer = ProgFlash) As String
        ' Checksum reads the image itself, so it works for any program size up to the flash size.
        Dim b = File.ReadAllBytes(prog)
        ' VB's And binds looser than + and *, so the whole sum is masked. For example, bytes 01 08
        ' with a 4-byte flash give 1 + 8 + 2 × 255 = 519 = &H207, printed "0207".
        Return (b.Sum(Function(x) CInt(x)) + (flash - b.Length) * 255 And &HFFFF).ToString("X4")
    End Function

    ''' <summary>
    ''' Picks the part and the board as a user does, then browses to the program file (and to the
    ''' customer information file when one is given).
    ''' </summary>
    Private Shared Sub Choose(f As OnePageConfig, board As String, prog As String, Optional cust As String = "",
                              Optional device As String = DeviceJobsTests.Device, Optional part As String = DeviceJobsTests.Part,
                              Optional size As String = "")
        ' The picks follow the order a user works in: family, then device, then part, then board.
        Pick(f.SelectFamilyCombo, Family)
        Pick(f.SelectDeviceCombo, device)
        ' An empty part skips the part combo, as the DC6688F2SCN tests need; an empty size leaves
        ' the size combo as it stands.
        If part <> "" Then Pick(f.SelectPartNoCombo, part)
        Pick(f.SelectSLBoardCombo, board)
        If size <> "" Then Pick(f.SelectProgSizeCombo, size)
        Browse(f, f.ProgBrowseButton, prog)
        If cust <> "" Then Browse(f, f.CustBrowseButton, cust)
    End Sub

    ''' <summary>
    ''' The path is preset in OpenFileDialog1 before the button opens it. DoEvents then runs the
    ''' pending window messages, so the click's effects settle before the next step.
    ''' </summary>
    Private Shared Sub Browse(f As OnePageConfig, button As Button, file As String)
        f.OpenFileDialog1.FileName = file
        button.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starts the program as Main does in the Test layout, runs the job once the window shows,
    ''' closes it and removes the session SETTINGS.TXT keeps.
    ''' </summary>
    Private Shared Sub WithWindow(job As Action(Of OnePageConfig))
        ' An empty develop.tmp beside the exe makes Main open the Test layout; the Finally removes
        ' it again.
        Dim marker = Path.Combine(Exe, "develop.tmp")
        File.WriteAllText(marker, "")
        Try
            Ui.Run(Sub()
                       ' The job is registered before Main is called, so it is already in place
                       ' when the window first shows.
                       WhenShown(Of OnePageConfig)(Sub(f)
                                                        job(f)
                                                    End Sub)
                       ISP_MAIN_.Main()
                   End Sub)
        Finally
            ' Runs whether Run returns normally or not, so a later test's Main starts without the
            ' marker or a saved session.
            File.Delete(marker)
            File.Delete(Path.Combine(Exe, "SETTINGS.TXT"))
        End Try
    End Sub

    ''' <summary>Types the name into the save dialog the program opens next and presses Save.</summary>
    Private Shared Sub SaveAs(dlg As SaveFileDialog, name As String)
        ' The dialog's form, file-name box and Save button are reached through non-public instance
        ' fields looked up by name.
        Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim form = CType(GetType(CommonDialog).GetField("form", Hidden).GetValue(dlg), Form)
        ' The timer only polls, so SaveAs must be called before the click that opens the dialog;
        ' the File test calls it just before OutFileButton. It ticks every 50 ms.
        Dim tm As New Timer With {.Interval = 50}
        ' The answer is set to None before the dialog opens and to OK only after Save is clicked.
        Ui.Answer = DialogResult.None
        AddHandler tm.Tick, Sub()
                                ' While the dialog's form is hidden the tick returns and the timer
                                ' keeps polling. It is stopped before typing, so no later tick
                                ' clicks Save a second time.
                                If Not form.Visible Then Return
                                tm.Stop()
                                CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dlg), ComboBox).Text = name
                                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dlg), Button).PerformClick()
                                Ui.Answer = DialogResult.OK
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' Puts a DC6688 family chip (88 66) with the product code and lock status in the EDP3
    ''' board's socket, blank from byte 8 on but for its trim (bytes 14 and 15, as Device Info
    ''' shows it).
    ''' </summary>
    Private Shared Sub InEdp3Socket(product As Byte, lock As Byte, Optional trim As Integer = &HFFFF)
        ' The info block is 72 bytes, indices 0 to 71; bytes 1 and 2 carry the family, byte 3 the
        ' product code and byte 4 the lock status.
        Dim info(71) As Byte
        info(1) = &H88 : info(2) = &H66 : info(3) = product : info(4) = lock
        For i = 8 To 22
            info(i) = &HFF
        Next
        ' The trim is stored high byte first: &H1B04 puts &H1B at byte 14 and &H04 at byte 15. The
        ' default &HFFFF leaves both bytes FF, like the rest of 8 to 22.
        info(14) = CByte(trim >> 8) : info(15) = CByte(trim And &HFF)
        ' Tests call this before WithWindow and after the constructor, whose delete of board_*
        ' would otherwise remove the file.
        File.WriteAllBytes(Path.Combine(Exe, "board_edp3_chip.info"), info)
    End Sub

    Private Shared Function Board(name As String) As Byte()
        ' File.ReadAllBytes throws FileNotFoundException when the named board file was never
        ' written.
        Return File.ReadAllBytes(Path.Combine(Exe, name))
    End Function

    Private Shared Function Count(text As String, part As String) As Integer
        ' Counts occurrences that do not overlap from the length removed. Three "Done !!" remove
        ' 21 characters, and 21 \ 7 = 3. The part must not be empty, or the integer division
        ' throws.
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    Private Shared Function TreeText(nodes As TreeNodeCollection) As String
        Dim s = ""
        For Each n As TreeNode In nodes
            ' The walk is depth first, each text followed by vbLf. A node "Device Type: " with a
            ' child "DC6688FSE" gives "Device Type: " & vbLf & "DC6688FSE" & vbLf, which is the
            ' form the asserts look for.
            s &= n.Text & vbLf & TreeText(n.Nodes)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Clicks Device Info, waits for the chip's fields in the dialog and closes it through its
    ''' Close button, as a user would; gives the tree's text.
    ''' </summary>
    Private Shared Function DeviceInfo(f As OnePageConfig) As String
        Dim tree = ""
        ' The handler is set before the click, and the tree is caught in the closure, so the value
        ' returned is the one filled in while the dialog showed.
        WhenShown(Of ProductInfoDialog)(Sub(d)
                                           Dim t = Diagnostics.Stopwatch.StartNew()
                                           ' Waits until the first node has children, meaning the
                                           ' chip's fields are in, or until 5 seconds pass; after
                                           ' a timeout the tree is read as it stands.
                                           Do While d.PDInfo1.Nodes.Count = 0 OrElse d.PDInfo1.Nodes(0).Nodes.Count = 0
                                               If t.ElapsedMilliseconds > 5000 Then Exit Do
                                               Application.DoEvents()
                                           Loop
                                           tree = TreeText(d.PDInfo1.Nodes)
                                           d.CloseButton.PerformClick()
                                       End Sub)
        f.ProductInfoButton.PerformClick()
        Return tree
    End Function

    <Fact>
    Public Sub DownloadToSlpProgramsTheChipThroughTheSlpBoardAndWritesTheDayLog()
        Dim prog = Program("prog.bin", 4096, 1)
        ' One second is taken off so that a log written within the same second of file-time
        ' resolution still counts as written by this run.
        Dim started = Date.Now.AddSeconds(-1)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       Choose(f, Slp, prog)
                       f.ConfigButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.Empty(Messages)
        Assert.Equal("OK!", status)
        Assert.Contains("1) Download to SL Programmer", log)
        Assert.Contains("a) Driver v00001050. . .(1min 20s)Done !!", log)
        Assert.Contains("Verifying Image File. . .Done !!", log)
        Assert.Contains("2) Programming IC", log)
        ' Exactly three "Done !!" in the whole log; the driver and image-verify lines checked
        ' above account for two of them.
        Assert.Equal(3, Count(log, "Done !!"))
        Assert.DoesNotContain("Failed", log)
        ' Port 1 holds what the board was given, the program at its place in the SLP image.
        Dim chip = Board("board_slp_chip01.bin")
        ' Port 1's chip file must equal the whole image the board holds, byte for byte.
        Assert.Equal(Board("board_slp.bin"), chip)
        Assert.Equal(File.ReadAllBytes(prog), chip.Skip(SlpImage).Take(4096).ToArray())
        ' From the program's end up to the 30 KB of program flash, every byte must be blank FF.
        Assert.All(chip.Skip(SlpImage + 4096).Take(ProgFlash - 4096), Sub(b) Assert.Equal(CByte(&HFF), b))
        Dim logs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Evririx", "SLP", "Log", CStr(Date.Today.Year))
        ' Only log files written since the run started are considered, so older logs in the year
        ' folder cannot satisfy the check.
        Dim today = IO.Directory.GetFiles(logs, "log-*.txt").Where(Function(l) File.GetLastWriteTime(l) >= started)
        ' The day log is read as UTF-16 (Encoding.Unicode) and must name the program file, quoted,
        ' by its full path.
        Assert.Contains(today, Function(l) File.ReadAllText(l, Encoding.Unicode).Contains("Program Flash Memory=""" & prog & """"))
    End Sub

    <Fact>
    Public Sub DownloadToSlpOfAnFl96PartSendsTheImageFileItWrote()
        Dim prog = Program("prog.bin", 4096, 3)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       ' Size "32" is picked for the FL96 part; the check is only that port 1
                       ' received the board image unchanged.
                       Choose(f, Slp, prog, device:="DC6688FLT", part:="DC6688FL96TT/TH", size:="32")
                       f.ConfigButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.DoesNotContain("Failed", log)
        Assert.Equal("OK!", status)
        Assert.Equal(Board("board_slp.bin"), Board("board_slp_chip01.bin"))
    End Sub

    <Fact>
    Public Sub DownloadToSlpOnTheEdpBoardProgramsTheChipDirectly()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       Choose(f, Edp, prog)
                       f.ConfigButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.Empty(Messages)
        Assert.Equal("OK!", status)
        Assert.Contains("Verifying Program Flash Memory. . .Done !!", log)
        Assert.Contains("Verifying Data Flash Memory. . .Done !!", log)
        ' The checksum is over the 4096-byte program plus FF for the remaining 30 KB, the default
        ' flash of Checksum.
        Assert.Contains("Check Sum for Program Flash Memory: 0x" & Checksum(prog), log)
        Assert.Contains("Verifying Customer Info" & vbCrLf & ". . .Done !!", log)
        Assert.DoesNotContain("Failed", log)
        Dim chip = Board("board_edp_chip.bin")
        ' The file holds the data flash then the program flash: 64 + 30720 bytes.
        Assert.Equal(EdpImage + ProgFlash, chip.Length)
        Assert.Equal(File.ReadAllBytes(prog), chip.Skip(EdpImage).Take(4096).ToArray())
        ' Everything after the program, to the end of the file, is FF.
        Assert.All(chip.Skip(EdpImage + 4096), Sub(b) Assert.Equal(CByte(&HFF), b))
    End Sub

    <Fact>
    Public Sub VerifyPassesAfterTheDownloadAndFailsOnceAnotherProgramIsLoaded()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim other = Program("other.bin", 4096, 2)
        Dim same = "", sameStatus = "", differs = "", differsStatus = ""
        WithWindow(Sub(f)
                       Choose(f, Edp, prog)
                       f.ConfigButton.PerformClick()
                       f.VerifyButton.PerformClick()
                       same = f.AutoRichTextBox1.Text
                       sameStatus = f.StatusLabel.Text
                       ' Only the file is swapped, with no download, so the chip still holds the
                       ' first program when Verify runs again.
                       Browse(f, f.ProgBrowseButton, other)
                       f.VerifyButton.PerformClick()
                       differs = f.AutoRichTextBox1.Text
                       differsStatus = f.StatusLabel.Text
                   End Sub)
        Assert.Equal("OK!", sameStatus)
        Assert.Contains("Checking Program Flash Memory Lock Status. . ." & vbCrLf & "Normal Access", same)
        Assert.Contains("Verifying Program Flash Memory. . .Done !!", same)
        Assert.DoesNotContain("Failed", same)
        Assert.Equal("Error!", differsStatus)
        Assert.Contains("Verifying Program Flash Memory. . .Failed !!", differs)
        ' The reported checksum is the first program's, the one on the chip, not the checksum of
        ' the file now loaded.
        Assert.Contains("Check Sum for Program Flash Memory: 0x" & Checksum(prog), differs)
        ' Verify only reads: the chip still holds the first program.
        Assert.Equal(File.ReadAllBytes(prog), Board("board_edp_chip.bin").Skip(EdpImage).Take(4096).ToArray())
    End Sub

    <Fact>
    Public Sub VerifyOfAChipLockedAgainstReadbackFails()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       Pick(f.SelectFamilyCombo, "DC6088")
                       Pick(f.SelectDeviceCombo, "DC6088F5")
                       Pick(f.SelectPartNoCombo, "DC6088F5 (32KB)")
                       Pick(f.SelectSLBoardCombo, Edp)
                       Browse(f, f.ProgBrowseButton, prog)
                       ' Locking is asked for on the download, so the following Verify finds the
                       ' chip unreadable.
                       f.ProgLockCheckBox.Checked = True
                       f.ConfigButton.PerformClick()
                       f.VerifyButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        ' Carriage returns are stripped so the two blank-line breaks compare as plain vbLf pairs.
        Assert.Contains("No Readback Access" & vbLf & vbLf & "Verifying. . .Failed !!", log.Replace(vbCr, ""))
        Assert.Equal("Error!", status)
    End Sub

    <Fact>
    Public Sub EraseBlanksTheChipAndVerifyThenReportsTheMismatch()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim erased = "", erasedStatus = "", verified = "", verifiedStatus = ""
        WithWindow(Sub(f)
                       Choose(f, Edp, prog)
                       f.ConfigButton.PerformClick()
                       f.EraseButton.PerformClick()
                       erased = f.AutoRichTextBox1.Text
                       erasedStatus = f.StatusLabel.Text
                       f.VerifyButton.PerformClick()
                       verified = f.AutoRichTextBox1.Text
                       verifiedStatus = f.StatusLabel.Text
                   End Sub)
        Assert.Equal("OK!", erasedStatus)
        ' Assert.Equal takes the whole text, so Erase leaves only its own two lines in the log.
        Assert.Equal("Erasing," & vbCrLf & "Verifying. . .Done !!", erased)
        ' All bytes of the EDP chip file, data area included, are FF after the erase.
        Assert.All(Board("board_edp_chip.bin"), Sub(b) Assert.Equal(CByte(&HFF), b))
        Assert.Equal("Error!", verifiedStatus)
        Assert.Contains("Verifying Program Flash Memory. . .Failed !!", verified)
    End Sub

    <Fact>
    Public Sub ReadChecksTheSettingsBlockTheSlpBoardHolds()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim plain = "", withId = "", idCode = -1
        WithWindow(Sub(f)
                       Choose(f, Slp, prog)
                       f.ConfigButton.PerformClick()
                       f.ReadButton.PerformClick()
                       plain = f.StatusLabel.Text
                       ' The result code of the first read is kept before the ID is set and a
                       ' second read runs.
                       idCode = Public1.DN_Result
                       ' The project ID a /SLPID run puts into the settings block.
                       Public1.SLPID_ID = "42"
                       ' The download is repeated so that the new ID is in the settings block when
                       ' Read checks it.
                       f.ConfigButton.PerformClick()
                       f.ReadButton.PerformClick()
                       withId = f.StatusLabel.Text
                   End Sub)
        ' The window itself gives no project ID, which the read reports as 61.
        Assert.Equal("Error!", plain)
        Assert.Equal(61, idCode)
        Assert.Equal("OK!", withId)
        Dim read = Board("read.tmp")
        ' read.tmp must equal the first 512 bytes of the board's image.
        Assert.Equal(Board("board_slp.bin").Take(512), read)
        ' The ID 42 sits at bytes 106 to 109, high byte first.
        Assert.Equal(New Byte() {0, 0, 0, 42}, read.Skip(106).Take(4))
    End Sub

    <Fact>
    Public Sub DeviceInfoShowsTheFamilyRevisionAndSizesOfTheChipAndClosesBackToTheWindow()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim tree = "", code = -1, enabled = False, again = ""
        WithWindow(Sub(f)
                       Choose(f, Edp, prog)
                       f.ConfigButton.PerformClick()
                       ' The chip in the socket: a DC6688 family part (88 66), product code &H95.
                       Dim info = Board("board_edp_chip.info")
                       ' The info file the download left is patched in place, only bytes 1 to 3,
                       ' keeping its other bytes as they were.
                       info(1) = &H88 : info(2) = &H66 : info(3) = &H95
                       File.WriteAllBytes(Path.Combine(Exe, "board_edp_chip.info"), info)
                       tree = DeviceInfo(f)
                       code = Public1.DN_Result
                       ' Closed, the dialog gives the window back: it downloads again.
                       enabled = f.Enabled
                       ' A second download after the dialog closes shows the window was given back
                       ' and works.
                       f.ConfigButton.PerformClick()
                       again = f.StatusLabel.Text
                   End Sub)
        Assert.Equal(0, code)
        Assert.True(enabled)
        Assert.Equal("OK!", again)
        Assert.Contains("Device Type: " & vbLf & "DC6688FSE", tree)
        Assert.Contains("Revision: " & vbLf & "0x95", tree)
        Assert.Contains("Program Flash Memory Lock Status: " & vbLf & "Normal Access", tree)
        Assert.Contains("Program Flash Memory Space: " & vbLf & "See Marking on Package", tree)
        Assert.Contains("Data Flash Memory Space: " & vbLf & "64 Bytes", tree)
        ' The tree's checksum must match the sum over the program plus FF up to 30 KB.
        Assert.Contains("Check Sum for Program Flash Memory: " & vbLf & "0x" & Checksum(prog), tree)
    End Sub

    <Fact>
    Public Sub DeviceInfoOfAChipThatGivesNoFamilyEndsWith25()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim tree = "", code = -1
        WithWindow(Sub(f)
                       ' No download runs first, and the constructor removed every board_* file,
                       ' so no chip info is available.
                       Choose(f, Edp, prog)
                       WhenShown(Of ProductInfoDialog)(Sub(d)
                                                          Dim t = Diagnostics.Stopwatch.StartNew()
                                                          ' Waits until the result code turns 25 or 3 seconds
                                                          ' pass, then reads the tree; only the "Getting
                                                          ' Information. . ." node is expected.
                                                          Do While Public1.DN_Result <> 25 AndAlso t.ElapsedMilliseconds < 3000
                                                              Application.DoEvents()
                                                          Loop
                                                          tree = TreeText(d.PDInfo1.Nodes)
                                                      End Sub)
                       f.ProductInfoButton.PerformClick()
                       code = Public1.DN_Result
                   End Sub)
        Assert.Equal(25, code)
        Assert.Equal("Getting Information. . ." & vbLf, tree)
    End Sub

    <Fact>
    Public Sub CustomInfoListsModelVersionAndChecksumOfEachDeviceAndClosesBackToTheWindow()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim cust = Path.Combine(Work, "cust.bin")
        ' The first two bytes read as Model 1234 and the next two as Version 5678 in the dialog's
        ' text.
        File.WriteAllBytes(cust, New Byte() {&H12, &H34, &H56, &H78, 0, 0})
        Dim text = "", enabled = False, again = ""
        WithWindow(Sub(f)
                       Choose(f, Slp, prog, cust)
                       f.ConfigButton.PerformClick()
                       WhenShown(Of CustomInfoDialog)(Sub(d)
                                                         d.RunButton.PerformClick()
                                                         text = d.CustomInfoRichTextBox1.Text
                                                         d.CloseButton.PerformClick()
                                                     End Sub)
                       f.CustomerInfoButton.PerformClick()
                       enabled = f.Enabled
                       f.ConfigButton.PerformClick()
                       again = f.StatusLabel.Text
                   End Sub)
        Assert.True(enabled)
        Assert.Equal("OK!", again)
        Assert.Contains("a) Driver v00000880. . .(1min 20s)Done !!", text)
        Assert.Contains("Device 1:" & vbCrLf & "Model: 1234" & vbCrLf & "Version: 5678" & vbCrLf & "Checksum: " & Checksum(prog), text)
        ' Ports 2 to 10 are not in use: no chip answers there.
        Assert.Contains("Device 10:" & vbCrLf & "Model: FFFF" & vbCrLf & "Version: FFFF" & vbCrLf & "Checksum: FFFF", text)
        ' Ten "Device " headings, one for each of ports 1 to 10.
        Assert.Equal(10, Count(text, "Device "))
    End Sub

    <Fact>
    Public Sub EraseAndProgramRewritesTheChip()
        Dim prog = Program("prog.bin", 4096, 3)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       ' The button's own part and board: DC6688FL32TT on the EDP2 board.
                       Choose(f, Edp, prog, device:="DC6688FLT", part:="DC6688FL32TT", size:="31")
                       ' Only the button's own log-in shows it, which no account here can give.
                       f.Button3.Visible = True
                       ' The button is made visible, so PerformClick acts on it the way a click
                       ' would.
                       f.Button3.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.Equal("OK!", status)
        Assert.Equal("Erasing," & vbCrLf & "Programming. . .Done !!", log)
        Dim chip = Board("board_edp_chip.bin")
        ' On this part and board the chip file is the 31 KB picked as size, with the program from
        ' byte 0 and no data area before it.
        Assert.Equal(31 * 1024, chip.Length)
        Assert.Equal(File.ReadAllBytes(prog), chip.Take(4096).ToArray())
    End Sub

    <Fact>
    Public Sub FileWritesTheSlpImageOfTheProjectToTheNamedBin()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim out = Path.Combine(Work, "image.bin")
        WithWindow(Sub(f)
                       Choose(f, Slp, prog)
                       ' SaveAs arms its timer before the click that opens the save dialog.
                       SaveAs(f.SaveFileDialog1, out)
                       f.OutFileButton.PerformClick()
                   End Sub)
        Assert.Empty(Messages)
        Dim image = File.ReadAllBytes(out)
        ' The whole SLP image, &H1C000 bytes, as the board would be given it.
        Assert.Equal(&H1C000, image.Length)
        Assert.Equal(File.ReadAllBytes(prog), image.Skip(SlpImage).Take(4096).ToArray())
        ' The settings block carries the part name for the board's display.
        Assert.Equal("DC6688F30SE", Encoding.ASCII.GetString(image, 48, 11))
        ' Neither the image nor write2.tmp may be left in the exe's folder; the output goes only
        ' to the named path.
        Assert.False(File.Exists(Path.Combine(Exe, "image.bin")))
        Assert.False(File.Exists(Path.Combine(Exe, "write2.tmp")))
    End Sub

    <Fact>
    Public Sub ALockedDownloadThroughTheEdp3ControllerChecksTheOneLockOfAnF2scn()
        Dim prog = Program("prog.bin", 1024, 1)
        Dim log = "", status = "", verified = ""
        ' The chip in the socket: a DC6688F2SCN (product code &H87), which has one lock.
        InEdp3Socket(&H87, &H3)
        WithWindow(Sub(f)
                       Choose(f, "DCT-EDP Rev3.0", prog, device:="DC6688F2SCN", part:="")
                       f.ProgLockCheckBox.Checked = True
                       f.ConfigButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                       f.VerifyButton.PerformClick()
                       verified = f.AutoRichTextBox1.Text
                   End Sub)
        Assert.Equal("OK!", status)
        Assert.Contains("Locking," & vbCrLf & "Verifying. . ." & vbCrLf & vbCrLf & "Verifying Customer Info. . .Done !!", log)
        Assert.DoesNotContain("Failed", log)
        ' The EDP3 chip file holds the 1024-byte program from byte 0.
        Assert.Equal(File.ReadAllBytes(prog), Board("board_edp3_chip.bin").Take(1024).ToArray())
        ' Locked, the chip no longer gives its program back.
        Assert.Contains("Checking Program Flash Memory Lock Status. . ." & vbCrLf & "No Readback Access", verified)
    End Sub

    <Fact>
    Public Sub TheTestLayoutOffersTheJobsOfTheChosenBoardAndDownloadWhereTheBigButtonStands()
        Dim prog = Program("prog.bin", 1024, 1)
        Dim offered As New List(Of String)
        WithWindow(Sub(f)
                       Dim jobs As Control() = {f.OutFileButton, f.VerifyProgImage, f.QtyCheck, f.IDCheck, f.CustomerInfoButton, f.ProductInfoButton, f.EraseButton, f.DebugButton}
                       ' Each snapshot joins, in the fixed order of jobs, the texts of the
                       ' controls visible at that moment.
                       Dim look = Sub() offered.Add(String.Join(", ", jobs.Where(Function(c) c.Visible).Select(Function(c) c.Text)))
                       Choose(f, Slp, prog)
                       look()
                       ' Qty and ID open their boxes.
                       f.QtyCheck.Checked = True
                       f.IDCheck.Checked = True
                       ' Both boxes must be enabled once Qty and ID are checked; unchecking Qty
                       ' disables its box again.
                       Assert.True(f.QtyText.Enabled And f.MaskText.Enabled)
                       f.QtyCheck.Checked = False
                       Assert.False(f.QtyText.Enabled)
                       Pick(f.SelectSLBoardCombo, Edp)
                       look()
                       Choose(f, "DCT-EDP Rev3.0", prog, device:="DC6688F2SCN", part:="")
                       look()
                       ' The control under a point 5 px inside the download button, hidden
                       ' controls skipped, must be that button itself, so no visible control
                       ' covers it.
                       Assert.Same(f.ConfigButton, f.GetChildAtPoint(f.ConfigButton.Location + New Drawing.Size(5, 5), GetChildAtPointSkip.Invisible))
                   End Sub)
        ' Three snapshots in order: the SLP board, then the EDP board, then the EDP3 board.
        Assert.Equal({"File, Verify Progr, Prog.Qty:, Check Customer ID -> Mask:, Custom Info", "Device Info, Erase", "Device Info, Erase, Debug"}, offered)
    End Sub

    <Fact>
    Public Sub TheFt2232dTestBoardDownloadsAndRunsDeviceInfoAndEraseAsTheEdp3BoardDoes()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim offered = "", tree = "", log = "", status = "", erased = ""
        ' The chip in the socket: a DC6688FST (product code &HAA), unlocked.
        InEdp3Socket(&HAA, &H33)
        WithWindow(Sub(f)
                       Choose(f, "FT2232D TEST Rev1.0", prog, device:="DC6688FST", part:="DC6688F16ST/STT")
                       offered = String.Join(", ", {f.ProductInfoButton, f.EraseButton, f.DebugButton}.Where(Function(c) c.Visible).Select(Function(c) c.Text))
                       ' Factory trim is chosen before the download, which the log then shows as
                       ' keeping the IC's trim value.
                       f.FactTrimRadio.PerformClick()
                       f.ConfigButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                       tree = DeviceInfo(f)
                       f.EraseButton.PerformClick()
                       erased = f.StatusLabel.Text
                   End Sub)
        Assert.Equal("Device Info, Erase, Debug", offered)
        Assert.Equal("OK!", status)
        Assert.Contains("Keep IC Trim Value(Factory)", log)
        Assert.Contains("Device Type: " & vbLf & "DC6688FST", tree)
        ' The DC6688F16ST has 16 KB of program flash, so the checksum pads with FF up to 16384
        ' bytes.
        Assert.Contains("Check Sum for Program Flash Memory: " & vbLf & "0x" & Checksum(prog, 16 * 1024), tree)
        Assert.Equal("OK!", erased)
        ' After Erase every byte of the EDP3 chip file is FF.
        Assert.All(Board("board_edp3_chip.bin"), Sub(b) Assert.Equal(CByte(&HFF), b))
    End Sub

    <Fact>
    Public Sub ThePartsWhoseModulesTestGenTmpDownloadOnAnSlpBoardAndTheWindowStays()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim results As New List(Of String)
        WithWindow(Sub(f)
                       ' Each row gives device, part and size; an empty size leaves the size combo
                       ' as it stands.
                       For Each p In {({"DC6688BT", "DC6688BT32UL", "31"}), ({"DC6688FSE", "DC6688F62SE/SER/SEE", ""}), ({"DC6688FLE", "DC6688FL96E/ET", "95"}), ({"DC6688FLE", "DC6688FL64E/ET/EE/EET", "63.5"})}
                           Choose(f, Slp, prog, device:=p(0), part:=p(1), size:=p(2))
                           f.ConfigButton.PerformClick()
                           results.Add(p(1) & " " & f.StatusLabel.Text)
                           ' After each part, port 1's chip file must equal the board's image
                           ' before the next part is picked.
                           Assert.Equal(Board("board_slp.bin"), Board("board_slp_chip01.bin"))
                       Next
                   End Sub)
        Assert.Equal({"DC6688BT32UL OK!", "DC6688F62SE/SER/SEE OK!", "DC6688FL96E/ET OK!", "DC6688FL64E/ET/EE/EET OK!"}, results)
    End Sub

    <Fact>
    Public Sub OnSiteAndFactoryTrimThroughTheEdp3BoardKeepTheTrimTheChipHolds()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim logs As New List(Of String), results As New List(Of String)
        Dim before = "", after = ""
        ' A DC6688FST (product code &HAA) that holds trim 1B 04 in its info block.
        InEdp3Socket(&HAA, &H33, trim:=&H1B04)
        WithWindow(Sub(f)
                       Choose(f, "DCT-EDP Rev3.0", prog, device:="DC6688FST", part:="DC6688F16ST/STT")
                       before = DeviceInfo(f)
                       ' On-site trim is the board's default.
                       f.ConfigButton.PerformClick()
                       logs.Add(f.AutoRichTextBox1.Text)
                       results.Add(f.StatusLabel.Text)
                       after = DeviceInfo(f)
                       ' The same program goes to a second part on the same board, first with the
                       ' default on-site trim, then with factory trim.
                       Choose(f, "DCT-EDP Rev3.0", prog, device:="DC6688BT", part:="DC6688BT32UL", size:="31")
                       f.ConfigButton.PerformClick()
                       logs.Add(f.AutoRichTextBox1.Text)
                       results.Add(f.StatusLabel.Text)
                       f.FactTrimRadio.PerformClick()
                       f.ConfigButton.PerformClick()
                       logs.Add(f.AutoRichTextBox1.Text)
                       results.Add(f.StatusLabel.Text)
                   End Sub)
        ' The three results are the FST download, then the BT downloads with on-site and with
        ' factory trim.
        Assert.Equal({"OK!", "OK!", "OK!"}, results)
        Assert.Contains("On-board Trim(On-site). . .Done !!", logs(0))
        Assert.Contains("On-board Trim(On-site). . .Done !!", logs(1))
        Assert.Contains("Keep IC Trim Value(Factory)", logs(2))
        Assert.All(logs, Sub(l) Assert.DoesNotContain("Failed", l))
        ' Device Info reads the same trim before and after the on-site download.
        Assert.Contains("Trim Value:" & vbLf & "0x1B04", before)
        Assert.Contains("Trim Value:" & vbLf & "0x1B04", after)
        ' The last download, the BT with factory trim, leaves the program at the start of the EDP3
        ' chip file.
        Assert.Equal(File.ReadAllBytes(prog), Board("board_edp3_chip.bin").Take(4096).ToArray())
    End Sub

    <Fact>
    Public Sub VerifyProgrReadsTheImageBackFromTheSlpBoard()
        Dim prog = Program("prog.bin", 4096, 1)
        Dim status = ""
        WithWindow(Sub(f)
                       Choose(f, Slp, prog)
                       f.ConfigButton.PerformClick()
                       f.VerifyProgImage.PerformClick()
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.Empty(Messages)
        Assert.Equal("OK!", status)
    End Sub

    <Fact>
    Public Sub DebugProgramsTheTestBlockThroughTheEdp3ControllerAndReadsItBack()
        Dim prog = Program("prog.bin", 1024, 1)
        Dim log = "", status = ""
        WithWindow(Sub(f)
                       Choose(f, "DCT-EDP Rev3.0", prog, device:="DC6688F2SCN", part:="")
                       ' The download runs first, so the test block has a program to replace.
                       f.ConfigButton.PerformClick()
                       f.DebugButton.PerformClick()
                       log = f.AutoRichTextBox1.Text
                       status = f.StatusLabel.Text
                   End Sub)
        Assert.Equal("OK!", status)
        Assert.EndsWith("Erasing," & vbCrLf & "Programming," & vbCrLf & "Verifying. . ." & vbCrLf & "Done !!(write6-test.tmp)", log)
        ' The block takes the place of the program the download left there.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Exe, "write6-test.tmp")), Board("board_edp3_chip.bin").Take(128).ToArray())
    End Sub

    <Fact>
    Public Sub ARunWithNoPartChosenStopsWithNoIcFamilySelected()
        Dim status = ""
        WithWindow(Sub(f)
                       ' Nothing is chosen before the download is clicked.
                       f.ConfigButton.PerformClick()
                       status = f.StatusLabel.Text
                   End Sub)
        ' Exactly one entry, with this text.
        Assert.Equal({"No IC Family Selected"}, Messages)
        Assert.Equal("Error!", status)
        ' The run stops before anything is written to the SLP board's image file.
        Assert.False(File.Exists(Path.Combine(Exe, "board_slp.bin")))
    End Sub

End Class
