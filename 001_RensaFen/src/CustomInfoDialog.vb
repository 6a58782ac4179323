' Dialog that centers itself over OnePageConfig on load, shows the voltage field only to three
' listed accounts, and hands its text boxes and compare checkbox to Run_CustInfo when Run is
' clicked.
Option Strict Off
Option Explicit On

Friend Class CustomInfoDialog
	Inherits System.Windows.Forms.Form
	
	Private Sub Form_Close()
		Me.Dispose()
	End Sub
	
	Private Sub CloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' Closing by any route ends in Form_Close, which disposes the form.
	''' </summary>
	Private Sub CustomInfoDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		Form_Close()
	End Sub
	
	Private Sub CustomInfoDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Centers on OnePageConfig, e.g. X=100, width 800, dialog width 400 gives Left = 100 +
		' (800-400)/2 = 300.
		Me.Left = CInt(OnePageConfig.Location.X + (OnePageConfig.Width - Me.Width) / 2)
		Me.Top = CInt(OnePageConfig.Location.Y + (OnePageConfig.Height - Me.Height) / 2)
		Form2()
	End Sub
	
	Private Sub Form2()
		' Account must match exactly; any other value, including empty, hides both voltage
		' controls.
		If frm_login.Account = "qauser" Or frm_login.Account = "develop" Or frm_login.Account = "sc6606" Then
			VoltageTextBox.Visible = True
			VoltageLabel.Visible = True
		Else
			VoltageTextBox.Visible = False
			VoltageLabel.Visible = False
		End If
		
	End Sub
	
	Private Sub RunButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RunButton.Click
		Run_CustInfo(CustomInfoRichTextBox1, RtbCompareCS, VoltageTextBox, ChkCompareCS)
	End Sub
	
	Private Sub ChkCompareCS_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkCompareCS.CheckStateChanged
		
		If ChkCompareCS.CheckState = System.Windows.Forms.CheckState.Checked Then
			' Cleared each time it is shown, so earlier comparison text is not displayed.
			RtbCompareCS.Text = ""
			RtbCompareCS.Visible = True
		Else
			RtbCompareCS.Visible = False
		End If
		
	End Sub
End Class
