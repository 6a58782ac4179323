Imports System.IO
Imports EVRIVIK

''' <summary>EVRIVIK's jobs, driven through Form1 as a user drives it.</summary>
Public Class Form1Tests

    ''' <summary>
    ''' Folder of the assembly that holds Form1. The tests run the exe from here and put the develop
    ''' marker and the template folders here.
    ''' </summary>
    Private ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)

    ''' <summary>
    ''' Shows the form and pumps the message queue once, so its Load and Shown handlers have run
    ''' before a test reads any control.
    ''' </summary>
    Private Function Open() As Form1
        Dim f As New Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Picks the levels top-down because each pick fills the next combo. The part pick is skipped
    ''' when that combo is disabled, which happens when the series has a single part that is already
    ''' selected.
    ''' </summary>
    Private Function OpenAtPart(family As String, series As String, part As String) As Form1
        Dim f = Open()
        Pick(f.SelectFamilyCombo, family)
        Pick(f.SelectDeviceCombo, series)
        If f.SelectPartNoCombo.Enabled Then Pick(f.SelectPartNoCombo, part)
        Return f
    End Function

    <Fact>
    Public Sub ProgramStartsAndKeepsItsWindowOpen()
        ' The test passes only if the process is still running after 4 seconds. A live process is
        ' killed; a finished one has its exit code put in the failure message.
        Dim p = Process.Start(New ProcessStartInfo("mono", "EVRIVIK.exe") With {.WorkingDirectory = ExeDir, .UseShellExecute = False})
        Dim exited = p.WaitForExit(4000)
        If Not exited Then p.Kill()
        Assert.False(exited, "EVRIVIK.exe ended at start with exit code " & If(exited, p.ExitCode, 0))
    End Sub

    <Fact>
    Public Sub StartShowsVersionCopyrightAndFamilies()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' The trailing space in the pattern requires more text after the three-part
                   ' version.
                   Assert.Matches("^Version \d+\.\d+\.\d+ ", f.lblVersion.Text)
                   ' The expected year comes from the exe's last-write time, not from today's
                   ' date.
                   Dim year = File.GetLastWriteTime(Path.Combine(ExeDir, "EVRIVIK.exe")).Year
                   Assert.StartsWith("Copyright " & year & " Evririx Ltd.", f.lblDescription.Text)
                   Assert.Equal({"-Please Select-", "DC6288", "DC6388", "DC6688"}, Entries(f.SelectFamilyCombo))
                   Assert.Equal("Source Code Template", f.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub DevelopFileMarksTheTitle()
        ' The empty develop.tmp beside the exe changes the title. The Finally block removes it so
        ' later tests see the normal title.
        Dim marker = Path.Combine(ExeDir, "develop.tmp")
        File.WriteAllText(marker, "")
        Try
            Ui.Run(Sub() Assert.Equal("Source Code Template - Test version! not MP", Open().Text))
        Finally
            File.Delete(marker)
        End Try
    End Sub

    <Fact>
    Public Sub CascadeFollowsEachLevelAndKeepsTheOtherEntries()
        Ui.Run(Sub()
                   Dim f = Open()
                   ' The series combo stays disabled until a family is chosen.
                   Assert.False(f.SelectDeviceCombo.Enabled)
                   Pick(f.SelectFamilyCombo, "DC6688")
                   ' Choosing a family drops only the "-Please Select-" entry and keeps the other
                   ' families.
                   Assert.Equal({"DC6288", "DC6388", "DC6688"}, Entries(f.SelectFamilyCombo))
                   Assert.Equal("DC6688", f.SelectFamilyCombo.Text)
                   Dim series = Entries(f.SelectDeviceCombo)
                   Assert.Equal("-Please Select-", series(0))
                   Assert.Contains("DC6688FLT", series)
                   Assert.DoesNotContain("DC6688F2T", series)
                   Pick(f.SelectDeviceCombo, "DC6688FLT")
                   ' Picking a series removes exactly one entry, the placeholder, from the series
                   ' list.
                   Assert.Equal(series.Length - 1, f.SelectDeviceCombo.Items.Count)
                   Dim parts = Entries(f.SelectPartNoCombo)
                   Assert.Equal("-Please Select-", parts(0))
                   Pick(f.SelectPartNoCombo, "DC6688FL96TT/TH")
                   Assert.Equal(parts.Length - 1, f.SelectPartNoCombo.Items.Count)
                   Assert.Equal("DC6688FL96TT/TH", f.SelectPartNoCombo.Text)
                   ' Two numbered remark lines joined by CRLF, with mark 4 listed before mark 3.
                   Assert.Equal("1) " & Module1.sMark_4 & vbCrLf & "2) " & Module1.sMark_3, f.LblRemark2.Text)

                   ' A series with one part selects it for you.
                   Pick(f.SelectDeviceCombo, "DC6688F2SCN")
                   ' A one-part list has no placeholder, and that part is already the combo's
                   ' text.
                   Assert.Equal({"DC6688F2SCN/F2SCNP"}, Entries(f.SelectPartNoCombo))
                   Assert.Equal("DC6688F2SCN/F2SCNP", f.SelectPartNoCombo.Text)
                   Assert.False(f.SelectPartNoCombo.Enabled)
                   Assert.Contains(Module1.sMark_1, f.LblRemark2.Text)
                   Pick(f.SelectDeviceCombo, "DC6688F05S")
                   Assert.Equal({"DC6688F05S/SN/SP"}, Entries(f.SelectPartNoCombo))

                   ' A new family clears the levels below.
                   Pick(f.SelectFamilyCombo, "DC6288")
                   ' A new family refills the series list with its placeholder, and it empties
                   ' both the part list and the remark.
                   Assert.Equal({"-Please Select-", "DC6288FT"}, Entries(f.SelectDeviceCombo))
                   Assert.Equal(0, f.SelectPartNoCombo.Items.Count)
                   Assert.Equal("", f.LblRemark2.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub LanguageOptionsFollowTheExtractorsInTheTemplateFolder()
        ' Which of ASM.exe and C.exe sit in this folder decides the language options. With both,
        ' ASM is checked. Without ASM, C is checked and ASM is disabled. With neither, the group
        ' is disabled.
        Dim folder = Path.Combine(ExeDir, "TP", "6288", "FT", "FT16")
        Ui.Run(Sub()
                   Dim f = OpenAtPart("DC6288", "DC6288FT", "DC6288FT16")
                   Assert.True(f.LangGroupBox.Enabled)
                   Assert.True(f.CRadio.Enabled)
                   Assert.True(f.ASMRadio.Checked)
               End Sub)
        ' The files are renamed rather than deleted so the Finally block can restore them. C.off
        ' exists only if the second stage ran, hence the check at restore time.
        File.Move(Path.Combine(folder, "ASM.exe"), Path.Combine(folder, "ASM.off"))
        Try
            Ui.Run(Sub()
                       Dim f = OpenAtPart("DC6288", "DC6288FT", "DC6288FT16")
                       Assert.True(f.LangGroupBox.Enabled)
                       Assert.True(f.CRadio.Checked)
                       Assert.False(f.ASMRadio.Enabled)
                   End Sub)
            File.Move(Path.Combine(folder, "C.exe"), Path.Combine(folder, "C.off"))
            Ui.Run(Sub() Assert.False(OpenAtPart("DC6288", "DC6288FT", "DC6288FT16").LangGroupBox.Enabled))
        Finally
            If File.Exists(Path.Combine(folder, "C.off")) Then File.Move(Path.Combine(folder, "C.off"), Path.Combine(folder, "C.exe"))
            File.Move(Path.Combine(folder, "ASM.off"), Path.Combine(folder, "ASM.exe"))
        End Try
    End Sub

    ''' <summary>Puts a recording explorer.exe first on PATH and returns the file it writes to.</summary>
    Private Function RecordExplorer() As String
        ' Writes a shell script named explorer.exe that appends its arguments to the log. The log
        ' is deleted first so the test sees only its own call. The StartsWith check keeps repeated
        ' calls from stacking the folder on PATH.
        Dim bin = Path.Combine(Path.GetTempPath(), "evrivik-explorer")
        Directory.CreateDirectory(bin)
        Dim log = Path.Combine(bin, "explorer.log")
        File.Delete(log)
        File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$*"" >> """ & log & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "explorer.exe")).WaitForExit()
        Dim pathVar = Environment.GetEnvironmentVariable("PATH")
        If Not pathVar.StartsWith(bin) Then Environment.SetEnvironmentVariable("PATH", bin & ":" & pathVar)
        Return log
    End Function

    Private Function NewFolder() As String
        ' A GUID in "N" form, 32 hex digits, gives each test a fresh folder.
        Dim d = Path.Combine(Path.GetTempPath(), "evrivik-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub KeilTemplateCreatesSourceCodeThroughTheExtractor()
        Dim log = RecordExplorer()
        ' The space in "My Work" checks that the path reaches explorer as one argument.
        Dim target = Directory.CreateDirectory(Path.Combine(NewFolder(), "My Work")).FullName
        Ui.Run(Sub()
                   Dim f = OpenAtPart("DC6688", "DC6688FLT", "DC6688FL96TT/TH")
                   f.CRadio.Checked = True
                   f.SaveFolderDialog.SelectedPath = target
                   f.TemplateButton.PerformClick()
                   Application.DoEvents()
                   Assert.Empty(Messages)
                   Assert.True(f.OK_StatusLabel.Available)
                   Assert.False(f.NG_StatusLabel.Available)
               End Sub)
        Assert.True(File.Exists(Path.Combine(target, "SourceCode", "main.c")))
        ' The pause lets the started script finish appending before the log is read. The expected
        ' argument uses a backslash before SourceCode even on this platform.
        Threading.Thread.Sleep(300)
        Assert.Equal({"/select," & target & "\SourceCode"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Public Sub KeilTemplateRefusesAnExistingSourceCodeOrNoFolder()
        Dim target = NewFolder()
        Directory.CreateDirectory(Path.Combine(target, "SourceCode"))
        Ui.Run(Sub()
                   ' This part is picked without setting a language, so the refusal is tested with
                   ' the default radio.
                   Dim f = OpenAtPart("DC6388", "DC6388FD", "DC6388FD8T4/A4")
                   f.SaveFolderDialog.SelectedPath = target
                   f.TemplateButton.PerformClick()
                   Assert.Equal({"Folder ""SourceCode"" already exists. Create fail!"}, Messages)
                   Assert.True(f.NG_StatusLabel.Available)
                   Assert.False(f.OK_StatusLabel.Available)

                   ' Clearing first makes the next assertion see only the message from the second
                   ' click.
                   Messages.Clear()
                   ' An empty SelectedPath counts as no folder chosen, and it gives its own
                   ' message while the NG label stays shown.
                   f.SaveFolderDialog.SelectedPath = ""
                   f.TemplateButton.PerformClick()
                   Assert.Equal({"No folder is selected. Create fail!"}, Messages)
                   Assert.True(f.NG_StatusLabel.Available)
               End Sub)
        ' Both refusals leave the existing SourceCode folder with no files written into it.
        Assert.Empty(Directory.GetFiles(Path.Combine(target, "SourceCode")))
    End Sub

End Class
