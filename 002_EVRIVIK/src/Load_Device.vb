Module Load_Device

    ''' <summary>
    ''' Column 0 is the shown name; "1" in column 2 lists it in EMT mode, "1" in column 1 otherwise.
    ''' Existing combo items are kept.
    ''' </summary>
    Public Sub Make_DeviceList(ByVal List As String(,), ByRef Combo As ComboBox)
        'Extract the device information to be loaded.
        For i = 0 To List.GetUpperBound(0) Step 1
            'If FA, then load EMT mode information.
            If UI_Mode(0) = EMT_cmd Then
                If List(i, 2) = "1" Then Combo.Items.Add(List(i, 0))
            Else
                'If non-FA version, then load General mode information.
                If List(i, 1) = "1" Then Combo.Items.Add(List(i, 0))
            End If
        Next
    End Sub

End Module
