' Helpers for path strings, file and folder copying, deleting, existence checks, Win32 attribute
' flags, text search and line replacement in text files, plus small WinForms helpers for combo
' boxes and tree views. The path helpers feed the others: FileCopy_Renamed appends GetFilename's
' result to a target folder, and ReplaceLines uses GetFilepath to move the process's current drive
' and directory before working through a "temp.txt" there. FolderCopy and FileCopy_Renamed report
' errors through RensaFen.DisplayErrMessage using the shared ShowMsgMode, sFile_SYS and ErrLineNo
' values, while DeleteFile fails silently.
Imports System.IO
Imports System.Runtime.InteropServices

Module FileManage

    ''' <summary>
    ''' ANSI kernel32 copy; it returns nonzero on success, and a bFailIfExists of 0 lets it
    ''' overwrite an existing target.
    ''' </summary>
    Private Declare Function CopyFile Lib "kernel32" Alias "CopyFileA" (ByVal _
            lpExistingFileName As String, ByVal lpNewFileName As _
            String, ByVal bFailIfExists As Integer) As Integer

    '设置文件或文件夹属性
    Private Declare Function SetFileAttributes Lib "kernel32" Alias "SetFileAttributesA" (ByVal lpFileName As String, ByVal dwFileAttributes As Integer) As Integer

    '获取文件属性
    Private Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer

    '------------------------------------------------------------
    '取不含后缀的文件名

    Public Function GetFilenameNoExt(ByVal Path As String) As String
        Dim sTemp As String

        ' Only "\" ends a folder here, unlike GetFilename. "C:\a\b.hex" gives "b.hex" and then
        ' "b"; the name must contain a dot, or Mid$ gets a length of -1.
        sTemp = Mid$(Path, InStrRev(Path, "\") + 1)
        GetFilenameNoExt = Mid$(sTemp, 1, InStrRev(sTemp, ".") - 1)
    End Function
    '------------------------------------------------------------
    '取文件名

    Public Function GetFilename(ByVal Path As String) As String
        ' "/" also ends a folder, as it does in the paths Mono gives.
        GetFilename = Mid$(Path, Math.Max(InStrRev(Path, "\"), InStrRev(Path, "/")) + 1)
    End Function
    '------------------------------------------------------------
    '取文件路径

    Public Function GetFilepath(ByVal Path As String) As String
        ' The trailing "\" (or "/") is kept, so "C:\a\b.hex" gives "C:\a\". A path with neither
        ' gives "".
        GetFilepath = Mid$(Path, 1, Math.Max(InStrRev(Path, "\"), InStrRev(Path, "/")))
    End Function
    '------------------------------------------------------------
    '取文件的后缀，如.HEX,.TXT等，包括小数点

    Public Function GetFileExt(ByVal Path As String) As String
        ' Everything from the last dot, so "C:\a\b.hex" gives ".hex", but "C:\v1.2\file" gives
        ' ".2\file"; a path with no dot passes a start of 0 to Mid$.
        GetFileExt = Mid$(Path, InStrRev(Path, "."))
    End Function

    Public Function GetFileDrive(ByVal Path As String) As String
        ' Up to and including the first "\", so "C:\a\b.hex" gives "C:\"; with no "\" the length
        ' is 0 and the result is "".
        GetFileDrive = Mid$(Path, 1, InStr(1, Path, "\"))
    End Function

    '------------------------------------------------------------

    Public Sub CreateFolder(ByVal path As String)
        ' Dir$ with vbDirectory also matches ordinary files, so an existing file of that name
        ' stops MkDir from running.
        If Dir$(path, vbDirectory) = "" Then MkDir(path)
    End Sub

    '------------------------------------------------------------

    Public Function FolderCopy(ByVal oldpath As String, ByVal newpath As String) As Boolean
        On Error GoTo errorhandler
        ' The True overwrite flag merges into an existing newpath, replacing files of the same
        ' name.
        Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(oldpath, newpath, True)
        FolderCopy = True
        Exit Function
errorhandler:
        RensaFen.DisplayErrMessage(ShowMsgMode, "Error in FolderCopy: " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
        FolderCopy = False
    End Function
    '------------------------------------------------------------

    Public Function FileCopy_Renamed(ByVal oldpath As String, ByVal newpath As String) As Boolean
        Dim retval As Long
        Dim newname As String
        On Error GoTo errorhandler
        ' The file name is joined straight onto newpath, so newpath must end with a separator, as
        ' GetFilepath's result does: "D:\out\" and "C:\a\b.hex" give "D:\out\b.hex".
        newname = newpath & GetFilename(oldpath)
        retval = CopyFile(oldpath, newname, 0)
        ' When CopyFile returns 0 no message is shown and the function keeps its default False.
        If retval <> 0 Then
            FileCopy_Renamed = True
        End If
        Exit Function
errorhandler:
        RensaFen.DisplayErrMessage(ShowMsgMode, "Error in FileCopy: " & Err.Description, sFile_SYS, ErrLineNo, 0, Nothing)
        FileCopy_Renamed = False
    End Function
    '刪除檔案, 成功後 RETURN true,若失敗則RETURN false
    '-------------------------------------------------------
    Public Function DeleteFile(ByVal Path As String) As Boolean
        On Error GoTo errorhandler
        ' Any failure, such as a missing or locked file, lands in errorhandler and returns False
        ' with no message.
        Kill(Path)
        DeleteFile = True
        Exit Function
errorhandler:
        DeleteFile = False
    End Function
    '檔案是否存在
    '-------------------------------------------------------
    Public Function FExists(ByVal OrigFile As String) As Boolean
        FExists = File.Exists(OrigFile)
    End Function
    '目錄是否存在
    '-------------------------------------------------------
    Public Function DirExists(ByVal OrigFile As String) As Boolean
        DirExists = System.IO.Directory.Exists(OrigFile)
    End Function
    '磁碟是否存在
    ' 0) 無此磁碟代號
    ' 1) 有此磁碟代號, 但未就緒
    '    1.1.1 沒有插磁片或未插好
    '    1.1.2 磁碟機未關好
    ' 2) 有此磁碟代號, 且已就緒
    '-------------------------------------------------------
    Public Function DExists(ByRef OrigFile As String) As Integer
        Dim fs As Object, d
        ' Late-bound FileSystemObject; OrigFile is passed unchanged to DriveExists and GetDrive.
        fs = CreateObject("Scripting.FileSystemObject")
        If fs.DriveExists(OrigFile) = True Then
            d = fs.GetDrive(OrigFile)
            If d.IsReady = True Then
                DExists = 2
            Else
                DExists = 1
            End If
        Else
            DExists = 0
        End If
    End Function
    Public Function GetAttributes(ByRef FileName As String, ByRef Archive As Boolean, _
            ByRef Hidden As Boolean, ByRef vReadOnly As Boolean, ByRef vSystem As Boolean) As Long
        Dim y As Long
        Archive = False
        Hidden = False
        vReadOnly = False
        vSystem = False

        ' The API returns -1 when the path cannot be read; the function then returns 0 with every
        ' flag left False, and otherwise 1.
        y = GetFileAttributes(FileName)

        If y = -1 Then Return 0

        GetAttributes = 1

        ' 128 is the plain "normal" attribute with no other bits set. Other bits, such as the
        ' directory bit 16, are ignored below.
        If y = 128 Then Exit Function
        If (y And 32) <> 0 Then Archive = True
        If (y And 4) <> 0 Then vSystem = True
        If (y And 2) <> 0 Then Hidden = True
        If (y And 1) <> 0 Then vReadOnly = True
    End Function

    Public Function SetAttributes(ByRef FileName As String, ByRef Archive As Boolean, _
            ByRef Hidden As Boolean, ByRef vReadOnly As Boolean, ByRef vSystem As Boolean) As Long
        Dim y As Long
        y = 0
        ' Builds the bit mask that GetAttributes reads, e.g. Archive and ReadOnly give 32 + 1 =
        ' 33. The API replaces the whole set, so any flag passed False is cleared.
        If Archive = True Then y = y + 32
        If Hidden = True Then y = y + 2
        If vReadOnly = True Then y = y + 1
        If vSystem = True Then y = y + 4
        ' With no flag set, 128 (normal) is passed.
        If y = 0 Then y = 128

        SetAttributes = SetFileAttributes(FileName, y)
    End Function

    Public Function SearchText(ByVal sFileName As String, ByVal sText As String, ByRef sRecordLine As String) As Boolean
        ' fStream and fRead are the same reader. A missing file throws here, because this function
        ' has no error handler.
        Dim fStream As New StreamReader(sFileName)
        Dim fRead As StreamReader = fStream
        SearchText = False
        While Not fStream.EndOfStream
            sRecordLine = fRead.ReadLine()
            ' Case-insensitive match. On a hit sRecordLine becomes the line after the match
            ' (Nothing if the match was the last line); with no hit it is left holding the last
            ' line read, and on an empty file it is unchanged.
            If InStr(1, sRecordLine, sText, CompareMethod.Text) <> 0 Then
                sRecordLine = fRead.ReadLine()
                SearchText = True

                Exit While
            End If
            ' Lets the UI keep handling messages between lines of a long file.
            Application.DoEvents()
        End While

        'Close the file
        fRead.Close()
        fRead = Nothing
    End Function


    '########################################################################################################
    'FILE:	ReplaceLine
    'PURPOSE:	Replace 1 or more lines in a file with a different string
    'PARAMETERS:	Filename (String, reference)
    '				Str_Renamed (String)
    '				WhichLine (Long, not reference)
    '				nNoLine (Long, not reference)
    'DATE:	7/25/2000	'EDITED: 20051130
    'NOTES:  Note using Read then buffering a file is MUCH quicker
    '			Than reading then writing each line
    Public Function ReplaceLines(ByRef Filename As String, ByVal Str_Renamed As String, ByVal WhichLine As Long, ByVal nNoLine As Long) As Integer


        Dim MyFile As Integer
        Dim TempFile As Integer
        Dim Pathname As String
        Dim StrFile As String
        Dim StrBefore As String
        Dim StrAfter As String
        Dim NumLines As Long
        Dim StrLength As Long
        Dim NumberOfLines As Long

        ' FreeFile returns the lowest unused number and nothing is opened in between, so both get
        ' the same number; this depends on MyFile being closed before TempFile is opened.
        MyFile = FreeFile()
        TempFile = FreeFile()

        ' The current drive and directory change for the whole process, so the relative "temp.txt"
        ' below is made beside Filename.
        Pathname = GetFilepath(Filename)
        ChDrive(Pathname)
        ChDir(Pathname)


        If FExists("temp.txt") Then
            DeleteFile("temp.txt")
        End If

        'MyFile is the file to edit.  This Opens an existing file
        FileOpen(MyFile, Filename, Microsoft.VisualBasic.OpenMode.Input)
        ' NumberOfLines holds a character count from here on, not a line count.
        NumberOfLines = LOF(MyFile)
        StrFile = InputString(MyFile, NumberOfLines)

        Dim retStr() As String = Split(StrFile, vbNewLine)
        NumLines = UBound(retStr) + 1

        ' WhichLine is the 1-based first line replaced. Trace with "a,b,c,d" each ending in
        ' vbNewLine (12 chars), WhichLine 2, nNoLine 1: StrBefore is "a" plus vbNewLine (3 chars),
        ' leaving 9.
        If WhichLine < 2 Then
            StrBefore = ""
        Else
            ReDim Preserve retStr(WhichLine - 2)
            StrBefore = Join(retStr, vbNewLine) & vbNewLine
        End If

        StrLength = Len(StrBefore)
        NumberOfLines = NumberOfLines - StrLength
        StrFile = Microsoft.VisualBasic.Right$(StrFile, NumberOfLines)

        retStr = Split(StrFile, vbNewLine)
        ' nNoLine lines after StrBefore are dropped; 0 drops none and only inserts Str_Renamed. In
        ' the trace StrAfter is "b" plus vbNewLine, leaving "c", "d" (6 chars).
        If nNoLine < 1 Then
            StrAfter = ""
        Else
            ReDim Preserve retStr(nNoLine - 1)
            StrAfter = Join(retStr, vbNewLine) & vbNewLine
        End If

        StrLength = Len(StrAfter)
        NumberOfLines = NumberOfLines - StrLength

        StrFile = Microsoft.VisualBasic.Right$(StrFile, NumberOfLines)
        StrLength = Len(StrFile)
        ' PrintLine adds its own vbNewLine, so one trailing pair is trimmed to keep the line
        ' count. The trace writes a, Str_Renamed, c, d.
        If Microsoft.VisualBasic.Right$(StrFile, 2) = vbNewLine Then
            StrFile = Microsoft.VisualBasic.Left$(StrFile, StrLength - 2)
        End If

        'CLOSE THIS FILE SO WE CAN DELETE OR WRITE IT
        FileClose(MyFile)

        'Open the temp file
        FileOpen(TempFile, "temp.txt", Microsoft.VisualBasic.OpenMode.Output)

        'print the string to the temp file
        PrintLine(TempFile, StrBefore & Str_Renamed & StrFile)
        FileClose(TempFile)

        ' The original is deleted before the rename, because Rename fails when the target already
        ' exists.
        DeleteFile(Filename)
        Rename("temp.txt", Filename)

    End Function

    Public Sub AutoSizeBox(ByRef combo As ComboBox)
        ' Automatisches verändern der Comboboxbreite
        Dim j As Long
        Dim i As Long
        Dim maxscroll As Long
        Dim g As Graphics
        Dim dummy As TextBox
        Dim sz As SizeF

        dummy = New TextBox
        g = combo.CreateGraphics

        ' An empty list leaves DropDownWidth unchanged.
        If combo.Items.Count = 0 Then g.Dispose() : Exit Sub

        j = combo.Items.Count - 1

        maxscroll = 0
        For i = 0 To j
            sz = g.MeasureString(CStr(combo.Items(i)), _
               combo.Font)
            If sz.Width > maxscroll Then
                maxscroll = CLng(sz.Width)
            End If
        Next i

        ' The widest item, measured in the combo's font, plus 30 pixels.
        combo.DropDownWidth = CInt(maxscroll + 30)
        g.Dispose()

    End Sub


    ' Funktion zum Text auszurichten
    Public Sub AlignText(ByVal txt As String, ByRef Combo As ComboBox, ByVal Alignment As System.Drawing.ContentAlignment)
        ' Pixels kept free at the right of the combo and not counted as room for padding.
        Const PicWidth As Integer = 25
        Dim x As New TextBox
        Dim a As Graphics = x.CreateGraphics
        Dim TextWidth As Double
        Dim SpaceWidth As Double
        Dim numSpaces As Integer
        Dim RemainingSpace As Double

        x.Text = txt
        x.Width = Combo.Width
        ' TextWidth is the measured width of txt, and SpaceWidth the extra width that one leading
        ' space adds.
        TextWidth = a.MeasureString(x.Text, x.Font, x.Width, StringFormat.GenericTypographic).Width
        RemainingSpace = Combo.Width - PicWidth - TextWidth
        x.Text = " " & txt
        SpaceWidth = a.MeasureString(x.Text, x.Font, x.Width, StringFormat.GenericTypographic).Width - TextWidth
        ' Spaces needed to fill the free width. E.g. combo 125, text 40, space 4: (125 - 25 - 40)
        ' / 4 = 15 spaces.
        numSpaces = CInt(RemainingSpace / SpaceWidth)
        Select Case Alignment
            Case ContentAlignment.MiddleCenter
                ' Half the spaces go on the left; CInt(7.5) rounds to even, giving 8.
                numSpaces = CInt(numSpaces / 2.0#)
                ' Text wider than the free room gives a negative count, so the padded length falls
                ' below the text length and no spaces are added. Alignments not listed add no item
                ' at all.
                Combo.Items.Add(txt.PadLeft(numSpaces + txt.Length, " "c))
            Case ContentAlignment.MiddleLeft
                Combo.Items.Add(txt.PadRight(numSpaces + txt.Length, " "c))
            Case ContentAlignment.MiddleRight
                Combo.Items.Add(txt.PadLeft(numSpaces + txt.Length, " "c))

        End Select
        a.Dispose()
        x.Dispose()
    End Sub

    Public Sub expandCollapseAllTreeviewNodes(ByRef nodes As TreeNodeCollection, ByVal expand As Boolean)
        Dim i As TreeNode
        ' Depth first: each node is expanded or collapsed before its children are visited.
        For Each i In nodes
            If expand Then
                i.Expand()
            Else
                i.Collapse()
            End If
            expandCollapseAllTreeviewNodes(i.Nodes, expand)
        Next
    End Sub

End Module
