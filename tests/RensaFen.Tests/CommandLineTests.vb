Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports RensaFen

''' <summary>
''' The command-line modes, run from a shell as a user runs them: RensaFen.exe as a child process
''' on a project file (.dcx) the program saved itself, with the device stand-in beside it. The
''' window mode /EMT is driven in the window Main opens for it.
''' </summary>
Public Class CommandLineTests
    Implements IDisposable, IClassFixture(Of CommandLineTests.SavedProjects)

    ''' <summary>The projects the tests share, saved once; their folders go when the tests end.</summary>
    Public Class SavedProjects
        Implements IDisposable
        Public FL32TT, FT32, F5 As String
        Public ReadOnly Folders As New List(Of String)

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each d In Folders
                IO.Directory.Delete(d, True)
            Next
        End Sub
    End Class

    Private Shared ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(OnePageConfig).Assembly.Location)
    Private ReadOnly Saved As SavedProjects
    Private ReadOnly Folders As New List(Of String)

    Public Sub New(saved As SavedProjects)
        Me.Saved = saved
    End Sub

    Private Function NewFolder(Optional keep As Boolean = False) As String
        Dim d = Path.Combine(Path.GetTempPath(), "rensafen-cl-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        If keep Then Saved.Folders.Add(d) Else Folders.Add(d)
        Return d
    End Function

    ''' <summary>
    ''' Each test leaves a blank board and no settings beside the exe, and removes its folders.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BlankBoard()
        File.Delete(Path.Combine(ExeDir, "SETTINGS.TXT"))
        For Each d In Folders
            IO.Directory.Delete(d, True)
        Next
    End Sub

    ''' <summary>Writes prog.hex: one 16-byte data record at 0 and the end record.</summary>
    Private Function WriteHex(folder As String, first As Integer) As String
        Dim rec As New List(Of Byte) From {16, 0, 0, 0}
        rec.AddRange(Enumerable.Range(first, 16).Select(Function(i) CByte(i And &HFF)))
        rec.Add(CByte((256 - (rec.Sum(Function(b) CInt(b)) And &HFF)) And &HFF))
        Dim file = Path.Combine(folder, "prog.hex")
        IO.File.WriteAllLines(file, {":" & String.Concat(rec.Select(Function(b) b.ToString("X2"))), ":00000001FF"})
        Return file
    End Function

    ''' <summary>
    ''' Saves a project as a user does in the main window: the part, the board, the flash size (when
    ''' the part has a list) and a program file, then Export > Project File into a new folder.
    ''' </summary>
    Private Function SaveProject(family As String, device As String, part As String, board As String, size As String) As String
        Dim folder = Path.Combine(NewFolder(True), "proj")
        IO.Directory.CreateDirectory(folder)
        Dim hex = WriteHex(NewFolder(True), &H31)
        Dim settings = Path.Combine(ExeDir, "SETTINGS.TXT")
        File.Delete(settings)
        Ui.Run(Sub()
                   WhenShown(Of OnePageConfig)(Sub(f)
                                                    Pick(f.SelectFamilyCombo, family)
                                                    Pick(f.SelectDeviceCombo, device)
                                                    If f.SelectPartNoCombo.Enabled Then Pick(f.SelectPartNoCombo, part)
                                                    Pick(f.SelectSLBoardCombo, board)
                                                    If f.SelectProgSizeCombo.Enabled Then Pick(f.SelectProgSizeCombo, size)
                                                    f.OpenFileDialog1.FileName = hex
                                                    f.ProgBrowseButton.PerformClick()
                                                    Application.DoEvents()
                                                    f.SaveFolderDialog.SelectedPath = folder
                                                    f.ProjectFileToolStripMenuItem.PerformClick()
                                                    Application.DoEvents()
                                                End Sub)
                   ISP_MAIN_.Main()
               End Sub)
        File.Delete(settings)
        Assert.Empty(Messages)
        ' The name the program gave the project, in the folder chosen or beside it.
        Dim dcx = Public1.SelectedFileNameProject
        Assert.StartsWith(Path.GetDirectoryName(folder), dcx)
        Assert.True(File.Exists(dcx), "The project was not saved.")
        Return dcx
    End Function

    ''' <summary>The DC6688FL32TT project on the DCT-SLP board, saved once for the tests.</summary>
    Private Function SlpProject() As String
        If Saved.FL32TT Is Nothing Then Saved.FL32TT = SaveProject("DC6688", "DC6688FLT", "DC6688FL32TT", "DCT-SLP Rev3.3", "16")
        Return Saved.FL32TT
    End Function

    ''' <summary>A DC6288FT32 project on the same board; its module programs a customer image.</summary>
    Private Function FT32Project() As String
        If Saved.FT32 Is Nothing Then Saved.FT32 = SaveProject("DC6288", "DC6288FT", "DC6288FT32", "DCT-SLP Rev3.3", "16")
        Return Saved.FT32
    End Function

    ''' <summary>A DC6088F5 project: a part the window offers that the emulator check does not list.</summary>
    Private Function F5Project() As String
        If Saved.F5 Is Nothing Then Saved.F5 = SaveProject("DC6088", "DC6088F5", "DC6088F5 (32KB)", "DC6688EDP-USB Rev2.0", "")
        Return Saved.F5
    End Function

    ''' <summary>An empty result file, as AppendTxt2/3/4 need it to exist.</summary>
    Private Function NewResultFile() As String
        Dim f = Path.Combine(NewFolder(), "result.txt")
        File.WriteAllText(f, "")
        Return f
    End Function

    Private Function ResultLines(file As String) As String()
        Return IO.File.ReadAllLines(file, Encoding.Unicode)
    End Function

    Private Function Lines(file As String, prefix As String) As String()
        Return ResultLines(file).Where(Function(l) l.StartsWith(prefix)).ToArray()
    End Function

    ''' <summary>A file the board stand-in keeps beside the exe (its memory, its chips).</summary>
    Private Function Board(name As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(ExeDir, name))
    End Function

    Private Sub BlankBoard()
        For Each f In IO.Directory.GetFiles(ExeDir, "board_*")
            File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' Runs RensaFen.exe with args from its folder, as a user would from a shell, and returns its
    ''' exit code. Windows whose title is in closeTitles are closed as a user closes them (the
    ''' window manager's close), and their titles are added to seen.
    ''' </summary>
    Private Function RunExe(args As String, Optional closeTitles As String() = Nothing, Optional seen As List(Of String) = Nothing) As Integer
        Dim psi As New ProcessStartInfo("mono", "RensaFen.exe " & args) With {
            .WorkingDirectory = ExeDir, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim output As New StringBuilder
        Dim keep As DataReceivedEventHandler = Sub(s, e)
                                                   SyncLock output
                                                       output.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        Using p = Process.Start(psi)
            AddHandler p.OutputDataReceived, keep
            AddHandler p.ErrorDataReceived, keep
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            p.StandardInput.Close()
            Dim deadline = DateTime.Now.AddSeconds(90)
            Do Until p.WaitForExit(200)
                If closeTitles IsNot Nothing Then X11.CloseWindows(closeTitles, seen)
                If DateTime.Now > deadline Then
                    p.Kill()
                    p.WaitForExit()
                    Throw New Exception("RensaFen " & args & " did not end." & vbLf & output.ToString())
                End If
            Loop
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Runs body in the window Main opens for a mode: Main's own start (with the test runner's
    ''' arguments, no switch) sets the program up, then the switches go into UI_Mode as Main reads
    ''' them (slot 0 the mode, 1 its project, 2 to 5 the positional switches) and the window is
    ''' shown as Main shows it. Returns DN_Result, Main's exit code.
    ''' </summary>
    Private Function InMode(slots As String(), account As String, body As Action(Of OnePageConfig)) As Integer
        Dim code = -1
        Dim settings = Path.Combine(ExeDir, "SETTINGS.TXT")
        Ui.Run(Sub()
                   Dim err As Exception = Nothing
                   Dim opened = False
                   Dim tm As New Timer With {.Interval = 100}
                   AddHandler tm.Tick, Sub()
                                           Dim f = Application.OpenForms.OfType(Of OnePageConfig).FirstOrDefault()
                                           If f Is Nothing OrElse Not f.Visible Then Return
                                           If Not opened Then
                                               f.Close()
                                               Return
                                           End If
                                           tm.Stop()
                                           Try
                                               body(f)
                                           Catch ex As Exception
                                               err = ex
                                               f.Close()
                                           End Try
                                       End Sub
                   tm.Start()
                   ISP_MAIN_.Main()
                   opened = True
                   Try
                       Array.Copy(slots, Public1.UI_Mode, slots.Length)
                       frm_login.Account = account
                       Global.RensaFen.My.MyProject.Forms.OnePageConfig.ShowDialog()
                       code = Public1.DN_Result
                   Finally
                       tm.Stop()
                       Public1.UI_Mode = New String(5) {"", "", "", "", "", ""}
                       frm_login.Account = ""
                   End Try
                   If err IsNot Nothing Then Throw New Exception(err.ToString(), err)
               End Sub)
        File.Delete(settings)
        Return code
    End Function

    ''' <summary>
    ''' Finds top-level windows on the display by title and asks them to close (WM_DELETE_WINDOW),
    ''' as a window manager's close button does.
    ''' </summary>
    Private Class X11
        <StructLayout(LayoutKind.Explicit, Size:=192)>
        Private Structure XClientMessageEvent
            <FieldOffset(0)> Public type As Integer
            <FieldOffset(32)> Public window As IntPtr
            <FieldOffset(40)> Public message_type As IntPtr
            <FieldOffset(48)> Public format As Integer
            <FieldOffset(56)> Public l0 As IntPtr
        End Structure

        Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
        Private Declare Function XCloseDisplay Lib "libX11.so.6" (d As IntPtr) As Integer
        Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (d As IntPtr) As IntPtr
        Private Declare Function XQueryTree Lib "libX11.so.6" (d As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
        Private Declare Function XFetchName Lib "libX11.so.6" (d As IntPtr, w As IntPtr, ByRef name As IntPtr) As Integer
        Private Declare Function XFree Lib "libX11.so.6" (p As IntPtr) As Integer
        Private Declare Function XInternAtom Lib "libX11.so.6" (d As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
        Private Declare Function XSendEvent Lib "libX11.so.6" (d As IntPtr, w As IntPtr, propagate As Boolean, mask As IntPtr, ByRef ev As XClientMessageEvent) As Integer
        Private Declare Function XFlush Lib "libX11.so.6" (d As IntPtr) As Integer

        Public Shared Sub CloseWindows(titles As String(), seen As List(Of String))
            Dim d = XOpenDisplay(IntPtr.Zero)
            If d = IntPtr.Zero Then Return
            Try
                Dim root, parent, children As IntPtr, n As Integer
                XQueryTree(d, XDefaultRootWindow(d), root, parent, children, n)
                For i = 0 To n - 1
                    Dim w = Marshal.ReadIntPtr(children, i * IntPtr.Size)
                    Dim p As IntPtr
                    If XFetchName(d, w, p) = 0 OrElse p = IntPtr.Zero Then Continue For
                    Dim title = Marshal.PtrToStringAnsi(p)
                    XFree(p)
                    If Not titles.Contains(title) Then Continue For
                    If seen IsNot Nothing AndAlso Not seen.Contains(title) Then seen.Add(title)
                    Dim ev As New XClientMessageEvent With {.type = 33, .window = w, .format = 32,
                        .message_type = XInternAtom(d, "WM_PROTOCOLS", False), .l0 = XInternAtom(d, "WM_DELETE_WINDOW", False)}
                    XSendEvent(d, w, False, IntPtr.Zero, ev)
                Next
                If children <> IntPtr.Zero Then XFree(children)
                XFlush(d)
            Finally
                XCloseDisplay(d)
            End Try
        End Sub
    End Class

    <Fact>
    Public Sub SlpaProgramsThePortsWritesTheResultFileAndEndsWith0()
        Dim dcx = SlpProject()
        Dim result = NewResultFile()
        BlankBoard()
        Assert.Equal(0, RunExe("/SLPA:" & dcx & " /SLPR:" & result & " /SLPK:261 /SLPD:3"))
        Dim all = ResultLines(result)
        Assert.Contains("ACTION=""AUTO""", all)
        Assert.Contains("TEXTBOX16=""Result checks LED on board.""", all)
        Assert.Equal({"DEVICE1=""1""", "DEVICE2=""1""", "DEVICE3=""1""", "DEVICE4=""0""", "DEVICE5=""0""", "DEVICE6=""0""", "DEVICE7=""0""", "DEVICE8=""0""", "DEVICE9=""0""", "DEVICE10=""0"""}, Lines(result, "DEVICE"))
        ' The three ports of /SLPD got the image the board holds; /SLPK went with the command.
        Assert.Equal(Board("board_slp.bin"), Board("board_slp_chip03.bin"))
        Assert.False(File.Exists(Path.Combine(ExeDir, "board_slp_chip04.bin")))
        Assert.Equal({1, 5}, Board("command2.tmp").Skip(2).Take(2).Select(Function(b) CInt(b)).ToArray())
    End Sub

    <Fact>
    Public Sub SlpvSlpcSlplAndSlpsReadBackWhatSlpaProgrammed()
        Dim dcx = SlpProject()
        BlankBoard()
        Assert.Equal(0, RunExe("/SLPA:" & dcx & " /SLPR:" & NewResultFile() & " /SLPD:2 /SLPID:300"))

        Dim verify = NewResultFile()
        Assert.Equal(0, RunExe("/SLPV:" & dcx & " /SLPR:" & verify & " /SLPD:2 /SLPID:300"))
        Assert.Contains("ACTION=""VERIFY""", ResultLines(verify))
        Assert.Equal({"DEVICE1=""1""", "DEVICE2=""1""", "DEVICE3=""0"""}, Lines(verify, "DEVICE").Take(3).ToArray())

        Dim checksum = NewResultFile()
        Assert.Equal(0, RunExe("/SLPC:" & dcx & " /SLPR:" & checksum & " /SLPD:2 /SLPID:300"))
        Assert.Contains("ACTION=""CHECKSUM""", ResultLines(checksum))
        Assert.Equal({"MODEL_1=""FFFF""", "MODEL_2=""FFFF""", "MODEL_3=""FFFF"""}, Lines(checksum, "MODEL_").Take(3).ToArray())
        Assert.Equal({"TRIM_1=""041B""", "TRIM_2=""041B""", "TRIM_3=""FFFF"""}, Lines(checksum, "TRIM_").Take(3).ToArray())
        Dim cs = Lines(checksum, "CHECKSUM_1=").Single()

        Dim lcd = NewResultFile()
        Assert.Equal(0, RunExe("/SLPL:" & dcx & " /SLPR:" & lcd))
        Assert.Contains("ACTION=""LCD Message""", ResultLines(lcd))
        ' The first line ends in the project ID of /SLPID, the second starts with the firmware ID,
        ' whose checksum the checksum read gave.
        Assert.Matches("^LCD1="".* 0300""$", Lines(lcd, "LCD1=").Single())
        Assert.StartsWith("LCD2=""FFFF:FFFF:" & cs.Substring(12, 4), Lines(lcd, "LCD2=").Single())

        ' /SLPS checks the settings block and its project ID. The encrypted debug_pms.txt is not
        ' written: the key in this build is a placeholder DES refuses.
        File.Delete(Path.Combine(ExeDir, "debug_pms.txt"))
        Assert.Equal(0, RunExe("/SLPS:" & dcx))
        Assert.False(File.Exists(Path.Combine(ExeDir, "debug_pms.txt")))
    End Sub

    <Fact>
    Public Sub SlpxDownloadsToTheBoardFoundAndProgramsNoIC()
        Dim dcx = SlpProject()
        Dim result = NewResultFile()
        BlankBoard()
        Assert.Equal(0, RunExe("/SLPX:" & dcx & " /SLPR:" & result & " /SLPD:4 /SLPT:0"))
        Dim all = ResultLines(result)
        Assert.Contains("ACTION=""DOWNLOAD""", all)
        Assert.Contains("DN_RESULT=""1""", all)
        Assert.DoesNotContain(all, Function(l) l.Contains("Programming IC"))
        Assert.False(File.Exists(Path.Combine(ExeDir, "board_slp_chip01.bin")))
        ' Four ports (/SLPD), and the on-site trim (/SLPT:0), which copies byte 6 behind the trim
        ' program.
        Dim image = Board("board_slp.bin")
        Assert.Equal({0, 0, 0, 0, 255, 255, 255, 255, 255, 255}, image.Skip(16).Take(10).Select(Function(b) CInt(b)).ToArray())
        Assert.Equal(image(6), image(8576))

        ' Anything but 0 is the factory trim, with no copy.
        Assert.Equal(0, RunExe("/SLPX:" & dcx & " /SLPR:" & result & " /SLPD:4 /SLPT:1"))
        image = Board("board_slp.bin")
        Assert.NotEqual(image(6), image(8576))
    End Sub

    <Fact>
    Public Sub Slpa2rReadsTheBoardInSlaveModeAndSldiWritesTheProgrammerID()
        Dim dcx = SlpProject()
        BlankBoard()
        Dim read = NewResultFile()
        Assert.Equal(0, RunExe("/SLPA2R:" & dcx & " /SLPR:" & read))
        Assert.Contains("ACTION=""AUTO v2 Read""", ResultLines(read))
        Assert.Contains("RESULT=""1""", ResultLines(read))

        Dim id = NewResultFile()
        Assert.Equal(0, RunExe("/SLDI:" & dcx & " /SLPR:" & id & " /ID:7"))
        Assert.Contains("ACTION=""Download Programmer ID""", ResultLines(id))
        Assert.Contains(ResultLines(id), Function(l) l.Contains("Verifying Programmer User ID. . .Done !!"))
        Assert.Equal(7, Board("board_slp.bin")(31))
        ' A later download keeps the ID the board holds.
        Assert.Equal(0, RunExe("/SLPA:" & dcx & " /SLPR:" & NewResultFile()))
        Assert.Equal(7, Board("board_slp.bin")(31))
    End Sub

    <Fact>
    Public Sub SlpuSendsTheCustomerImageToTheBoardSlppiNames()
        Dim dcx = FT32Project()
        Dim custom = Path.Combine(NewFolder(), "custom.bin")
        File.WriteAllBytes(custom, Enumerable.Range(0, 640).Select(Function(i) CByte(i Mod 251)).ToArray())
        Dim result = NewResultFile()
        BlankBoard()
        Assert.Equal(0, RunExe("/SLPA:" & dcx & " /SLPR:" & result & " /SLPU:" & custom & " /SLPPI:DC6688SLP-USB,DC150601"))
        Assert.Contains("DEVICE1=""1""", ResultLines(result))
        ' The image with its two trailer bytes, the length used and the version.
        Assert.Equal(File.ReadAllBytes(custom).Concat({CByte(&H80), CByte(0)}).ToArray(), Board("board_slp_custom.bin"))
    End Sub

    <Fact>
    Public Sub AprTellsWhetherThisBuildSupportsTheProjectsPart()
        Assert.Equal(0, RunExe("/APR:" & SlpProject()))

        Dim seen As New List(Of String)
        Assert.Equal(64, RunExe("/APR:" & F5Project(), {"Checking Config..."}, seen))
        Assert.Equal({"Checking Config..."}, seen)
    End Sub

    <Fact>
    Public Sub PDownloadsTheHexProgramByItselfAsFL64XForAnFlbProjectWithId144AndEndsWith0()
        Dim dcx = SaveProject("DC6688", "DC6688FLB", "DC6688FL32B", "DCT-SLP Rev3.3", "")
        Dim hex = WriteHex(NewFolder(), &H41)
        BlankBoard()
        Assert.Equal(0, RunExe("/P:" & dcx & " /ID:144 /HEX:" & hex))
        ' The program of /HEX, not the project's, is in the image the board holds from &H4000,
        ' and the chip on the port got it.
        Dim image = Board("board_slp.bin")
        Assert.Equal(Enumerable.Range(&H41, 16).Select(Function(i) CByte(i)), image.Skip(&H4000).Take(16))
        Assert.Equal(image, Board("board_slp_chip01.bin"))
        ' The first LCD line (bytes 48 on) names the part /ID 144 made of the FLB project.
        Assert.StartsWith("DC6688FL64X ", Encoding.ASCII.GetString(image, 48, 16))
        ' A part whose download takes the key through the other command table does the same.
        dcx = SaveProject("DC6688", "DC6688FSE", "DC6688F30SE/SET/SEE", "DC6688SLP-USB Rev3.2", "")
        BlankBoard()
        Assert.Equal(0, RunExe("/P:" & dcx & " /HEX:" & hex))
        Assert.Equal(Enumerable.Range(&H41, 16).Select(Function(i) CByte(i)), Board("board_slp_chip01.bin").Skip(&H4000).Take(16))
    End Sub

    <Fact>
    Public Sub EmtSavesTheChoicesMadeAndEndsWith0()
        ' The data and customer files lie outside the project's folder, in a shorter path.
        Dim outside = NewFolder()
        Dim dcx = Path.Combine(outside, "proj", "ide.dcx")
        IO.Directory.CreateDirectory(Path.GetDirectoryName(dcx))
        Dim data = Path.Combine(outside, "data.bin")
        File.WriteAllBytes(data, Enumerable.Repeat(CByte(9), 500).ToArray())
        Dim cust = Path.Combine(outside, "cust.bin")
        File.WriteAllBytes(cust, {&H12, &H34, &H56, &H78, 0, 0, &HA5, &H5A})
        Dim title = ""
        Dim code = InMode({"/EMT", dcx}, "",
                          Sub(f)
                              title = f.Text
                              Pick(f.SelectFamilyCombo, "DC6688")
                              Pick(f.SelectDeviceCombo, "DC6688FLT")
                              Pick(f.SelectPartNoCombo, "DC6688FL32TT")
                              Pick(f.SelectSLBoardCombo, "DCT-SLP Rev3.3")
                              Pick(f.SelectProgSizeCombo, "16")
                              f.OpenFileDialog1.FileName = data
                              f.DataBrowseButton.PerformClick()
                              f.OpenFileDialog1.FileName = cust
                              f.CustBrowseButton.PerformClick()
                              ' The big button a user clicks is "OK" here.
                              CType(f.GetChildAtPoint(f.ConfigButton.Location + New Drawing.Size(5, 5), GetChildAtPointSkip.Invisible), Button).PerformClick()
                          End Sub)
        Assert.Empty(Messages)
        Assert.Equal("Programming Settings", title)
        Assert.Equal(0, code)
        Dim saved = File.ReadAllLines(dcx)
        For Each pair In {({"Part No:", "DC6688FL32TT"}), ({"ISP Board:", "DCT-SLP Rev3.3"}), ({"Program Flash Size:", "16"}),
                          ({"Data Flash Memory:", data}), ({"Input Customer Information:", cust})}
            Assert.Equal(pair(1), saved(Array.IndexOf(saved, pair(0)) + 1))
        Next
        ' Both files are copied beside the project.
        Assert.Equal(File.ReadAllBytes(data), File.ReadAllBytes(Path.Combine(outside, "proj", "data.bin")))
        Assert.Equal(File.ReadAllBytes(cust), File.ReadAllBytes(Path.Combine(outside, "proj", "cust.bin")))
        ' The program reads it back as a project of a part it supports.
        Assert.Equal(0, RunExe("/APR:" & dcx))
    End Sub

    <Fact>
    Public Sub AProjectFileThatIsNotThereEndsWith59AndTheMessage()
        Dim missing = Path.Combine(NewFolder(), "none.dcx")
        Dim result = NewResultFile()
        Assert.Equal(59, RunExe("/SLPA:" & missing & " /SLPR:" & result))
        Assert.Contains("ERROR1="" Project File not found !! """, ResultLines(result))

        Dim seen As New List(Of String)
        Assert.Equal(59, RunExe("/APR:" & missing, {" Error "}, seen))
        Assert.Equal({" Error "}, seen)
    End Sub

End Class
