''' <summary>
''' About box. Product name, version and copyright come from the assembly through
''' My.Application.Info; the version is shown as Major.Minor.Build, as the log file writes it.
''' OKButton closes the box through its DialogResult.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " & My.Application.Info.Title
        ProductLabel.Text = My.Application.Info.ProductName
        VersionLabel.Text = "Version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        CopyrightLabel.Text = My.Application.Info.Copyright
    End Sub
End Class
