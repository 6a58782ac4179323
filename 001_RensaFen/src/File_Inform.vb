' Builds a text summary of the program, data and custom files currently selected in Launch_Wizard
' and shows it in FmRichTextBox1 when the form loads. Each selected file adds a heading, its name,
' and its creation and last-write times read through System.IO. The shared iOperatingMode value
' decides whether names appear as stored or cut down to the file name.
Imports System.IO

Public Class File_Inform
    Private Sub File_Inform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strTitle As String
        Dim strNameProgram As String
        Dim strNameDATA As String
        Dim strNameCustom As String

        ' Mode 1 shows the stored names unchanged; any other mode keeps only the final component,
        ' so "dir\a.prg" becomes "a.prg".
        If iOperatingMode = 1 Then
            strNameProgram = Launch_Wizard.NowSelectedFileNameProgram
            strNameDATA = Launch_Wizard.NowSelectedFileNameData
            strNameCustom = Launch_Wizard.NowSelectedFileNameCustom
        Else
            strNameProgram = Path.GetFileName(Launch_Wizard.NowSelectedFileNameProgram)
            strNameDATA = Path.GetFileName(Launch_Wizard.NowSelectedFileNameData)
            strNameCustom = Path.GetFileName(Launch_Wizard.NowSelectedFileNameCustom)
        End If
        strTitle = ""
        ' A section is added only when its stored name is non-empty, so an unselected file leaves
        ' no heading.
        If Launch_Wizard.NowSelectedFileNameProgram <> "" Then
            strTitle = "Program File:"
            strTitle = strTitle & vbNewLine & strNameProgram
            ' The times are read from the stored value, not from the shortened display name.
            strTitle = strTitle & vbNewLine & "Created: " & File.GetCreationTime(Launch_Wizard.NowSelectedFileNameProgram).ToString()
            strTitle = strTitle & vbNewLine & "Modified: " & File.GetLastWriteTime(Launch_Wizard.NowSelectedFileNameProgram).ToString()
            strTitle = strTitle + vbNewLine
        End If

        If Launch_Wizard.NowSelectedFileNameData <> "" Then
            ' Later sections start with a blank line, separating them from any section before.
            strTitle = strTitle + vbNewLine & "Data File:"
            strTitle = strTitle & vbNewLine & strNameDATA
            strTitle = strTitle & vbNewLine & "Created: " & File.GetCreationTime(Launch_Wizard.NowSelectedFileNameData).ToString()
            strTitle = strTitle & vbNewLine & "Modified: " & File.GetLastWriteTime(Launch_Wizard.NowSelectedFileNameData).ToString()
            strTitle = strTitle + vbNewLine
        End If

        If Launch_Wizard.NowSelectedFileNameCustom <> "" Then
            strTitle = strTitle + vbNewLine & "Custom Info:"
            strTitle = strTitle & vbNewLine & strNameCustom
            strTitle = strTitle & vbNewLine & "Created: " & File.GetCreationTime(Launch_Wizard.NowSelectedFileNameCustom).ToString()
            strTitle = strTitle & vbNewLine & "Modified: " & File.GetLastWriteTime(Launch_Wizard.NowSelectedFileNameCustom).ToString()
            strTitle = strTitle + vbNewLine
        End If

        FmRichTextBox1.Clear()
        FmRichTextBox1.Text = strTitle
    End Sub
End Class
