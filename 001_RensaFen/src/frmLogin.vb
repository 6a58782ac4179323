Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Partial Friend Class frmLogin
	Inherits System.Windows.Forms.Form
	
	
    ''' <summary>
    ''' Only an empty text box is accepted here: the shared flag is set to 1, Account is cleared and
    ''' the form closes. Any typed text shows an error and leaves the form open.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        If txtUser.Text <> "" Then
            DisplayErrMessage(ShowMsgMode, "Wrong Username!", sFile_SYS, ErrLineNo, 0, Nothing)
        Else
            frm_login.frm_login_closed = 1
            frm_login.Account = ""
            Me.Close()
        End If
    End Sub

    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        ' ChkAccount closes this form only when the text matches a key.
        frm_login.ChkAccount(Me, txtUser.Text)
    End Sub

    Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the dialog over OnePageConfig. For example, width 800 at X 100 with a 300-wide
        ' dialog gives Left = 100 + 250 = 350.
        Me.Left = CInt(OnePageConfig.Location.X + (OnePageConfig.Width - Me.Width) / 2)
        Me.Top = CInt(OnePageConfig.Location.Y + (OnePageConfig.Height - Me.Height) / 2)
        frm_login_closed = 0
    End Sub
End Class
