Imports RensaFen

''' <summary>The start: ISP_MAIN_.Main opens the main window as the program does.</summary>
Public Class StartTests

    <Fact>
    Public Sub MainOpensTheWindowWithFamiliesAndAUserCloseEndsWith30()
        Dim families As String() = Nothing
        Dim code As Integer = -1
        Ui.Run(Sub()
                   ' Registered before Main because Main blocks while its window is open; the
                   ' timer then copies the family entries and closes the window as a user would.
                   WhenShown(Of OnePageConfig)(Sub(f) families = Entries(f.SelectFamilyCombo))
                   code = ISP_MAIN_.Main()
               End Sub)
        ' No message box was opened during the start or the close.
        Assert.Empty(Messages)
        Assert.Equal({"-Please Select-", "DC6088", "DC6288", "DC6688", "DC6388"}, families)
        Assert.Equal(30, code)
    End Sub

End Class
