''' <summary>
''' Message box with a download link, shown by NewMsgBoxA/B. The caller sets MB_sTitle,
''' MB_sMessageK, MB_Linklabel1_sMessage and MB_Linklabel1_sAddress just before ShowDialog, so the
''' box is disposed when it closes and the next call gets a new one that reads them again.
''' </summary>
Public Class NewMsgBox

    Private Sub NewMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = MB_sTitle
        MessageLabel.Text = MB_sMessageK
        LinkLabel1.Text = MB_Linklabel1_sMessage
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start(MB_Linklabel1_sAddress)
    End Sub

    Private Sub NewMsgBox_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
End Class
