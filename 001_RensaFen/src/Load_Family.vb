' Commits the pending family choice to the global setting or a project profile, and enables the
' confirm button once the family combo has a selection.
Option Explicit On

Module Load_Family

    Public Sub LoadFamily_Confirm2()
        SelectWhichFamily = NowSelectWhichFamily '2014/0430 add
    End Sub

    Public Sub LoadFamily_Confirm2(ByRef Profile As ProjectProfile)
        Profile.eSelectWhichFamily = NowSelectWhichFamily '2014/0430 add
    End Sub

    Public Sub SelectFamily_Command2(ByRef Combo As System.Windows.Forms.ComboBox, ByRef Command2 As System.Windows.Forms.Button)
        ' This only enables: a cleared selection (index -1) leaves the button as it was.
        If Combo.SelectedIndex <> -1 Then
            Command2.Enabled = True
        End If
    End Sub


End Module
