''' <summary>
''' Asked before a "Version:4.9.0" project is loaded. LoadP2_Rev4_9_0 takes the program, data and
''' custom file names through Select_File_1_PS3, Select_File_2_PS3 and LoadCustomInfo_2_PS2, which
''' keep the stored paths when SourceFileType is True and take the files from the project folder
''' (ProjectFilePath) when it is False. The 5.x loaders set SourceFileType from the operating mode;
''' here the user chooses, starting from the same default. Closing the box in any way keeps the
''' choice shown.
''' </summary>
Public Class OpenProject2

    Private Sub OpenProject2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If iOperatingMode = 1 Then
            StoredPathRadio.Checked = True
        Else
            ProjectFolderRadio.Checked = True
        End If
    End Sub

    Private Sub OpenProject2_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Public1.SourceFileType = StoredPathRadio.Checked
        Me.Dispose()
    End Sub
End Class
