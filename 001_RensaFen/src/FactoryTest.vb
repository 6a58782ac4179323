''' <summary>
''' Reads a colon-separated settings file and fills Windows Forms combo boxes from it, keeping the
''' parsed values in the module's public arrays. LoadSetting lists the name from every
''' "Description:" line before the "END" line. LoadSerialNumber lists the lines under the one
''' Description entry whose name equals Text1. Both methods open the file with encoding detection
''' and close it in a Finally block before filling the combo.
''' </summary>
Module FactoryTest
    Public sFile As String
    ''' <summary>
    ''' Starts with 11 slots (0 to 10). LoadSetting grows it with ReDim Preserve but never shrinks
    ''' it, so slots past the last loaded count can still hold names from an earlier file.
    ''' </summary>
    Public Description() As String = New String(10) {}
    Public Description1 As String
    Public SerialNum() As String = New String(100) {}
    Public SerialNum1 As String

    Public Sub LoadSetting(ByVal FileName As String, ByRef Combo As System.Windows.Forms.ComboBox)  '載入設定資料
        Dim Data As String
        Dim DataSort() As String
        Dim Count As Integer
        Dim MaxDescription As Integer

        Dim fp As IO.StreamReader
        fp = New IO.StreamReader(FileName, True)
        Try
            Count = 0
            Do
                Data = fp.ReadLine        '分析內容
                ' The "END" line stops the scan, so anything after it, including further
                ' Description blocks, is ignored.
                If Data = "END" Then Exit Do
                DataSort = Split(Data, ":")
                If DataSort(0) = "Description" Then
                    If Count > UBound(Description) Then ReDim Preserve Description(Count)
                    Description(Count) = DataSort(1)
                    ' The line right after a Description line is consumed unconditionally, then
                    ' lines are skipped until a blank one. VB compares Nothing as equal to "", so
                    ' end of file also ends this skip.
                    Data = fp.ReadLine
                    Do While Data <> ""                     '如果沒有空白行, 則不往下讀
                        Data = fp.ReadLine
                    Loop
                    ' Count advances for each Description line. It indexes Description, which grows
                    ' as needed.
                    Count += 1
                End If
            Loop
        Finally
            fp.Close()
        End Try
        fp = Nothing
        ' With no Description lines, Count stays 0 and MaxDescription is -1, so the loop below
        ' adds nothing and the combo is left empty.
        MaxDescription = Count - 1

        Combo.Items.Clear()
        For Count = 0 To MaxDescription
            Combo.Items.Add(Description(Count))
        Next Count

        '<Sample>
        '<Description>:<name>
        '<時間>:<內容>
        '<Description>:<name>
        '<01>:<不良內容>
        '<02>:<不良內容>
        '<name>:<item>
        '<name>:<item>
        '<name>:<value1>,<value2>,<value3>
        '(空白行)
    End Sub

    Public Sub LoadSerialNumber(ByVal FileName As String, Text1 As String, ByRef Combo As System.Windows.Forms.ComboBox)  '載入設定資料
        Dim Data As String
        Dim DataSort() As String
        Dim Count As Integer
        Dim MaxSerialNum As Integer

        Dim fp As IO.StreamReader
        fp = New IO.StreamReader(FileName, True)
        Try
            Count = 0
            Do
                Data = fp.ReadLine                                          '分析內容
                DataSort = Split(Data, ":")
                ' A line without a colon splits into a single element. This guard keeps
                ' DataSort(1) from being read, which matters because And evaluates both of its
                ' sides.
                If UBound(DataSort) > 0 Then
                    If DataSort(0) = "Description" And DataSort(1) = Text1 Then
                        ' Skips the header line that follows the matching Description, so
                        ' collection starts on the line after it.
                        Data = fp.ReadLine                                  'Serial:XXX
                        Count = 0
                        Data = fp.ReadLine
                        Do While Data <> ""
                            ' SerialNum starts with 101 entries, indexes 0 to 100, and grows as needed.
                            If Count > UBound(SerialNum) Then ReDim Preserve SerialNum(Count)
                            SerialNum(Count) = Data
                            Count += 1
                            Data = fp.ReadLine
                        Loop
                        Exit Do
                    End If
                End If
            Loop
        Finally
            fp.Close()
        End Try
        fp = Nothing
        MaxSerialNum = Count - 1

        Combo.SelectedIndex = -1
        Combo.Items.Clear()
        For Count = 0 To MaxSerialNum
            Combo.Items.Add(SerialNum(Count))
        Next Count

        'Sample:
        '<Description>:<name>
        '<Serial>:
        '<SerialNumber>
        '<SerialNumber>
        '
        '<Description>:<name>
        '<時間>:<內容>
        '<Description>:<name>
        '<01>:<不良內容>
        '<02>:<不良內容>
        '<name>:<item>
        '<name>:<item>
        '<name>:<value1>,<value2>,<value3>
        '(空白行)
    End Sub


End Module
