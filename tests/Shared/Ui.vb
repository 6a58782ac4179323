Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a test on a UI thread of its own, as the program's window would run, and answers the
''' framework's modal windows (message boxes, folder and file dialogs) the program opens, keeping
''' the text of each message box.
''' </summary>
Public Module Ui

    Public Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private ShownError As Exception

    Public Sub Run(body As Action)
        Dim err As Exception = Nothing
        Messages.Clear()
        Answer = DialogResult.OK
        ShownError = Nothing
        Dim t As New Thread(Sub()
                                Dim tm As New Windows.Forms.Timer With {.Interval = 50}
                                AddHandler tm.Tick, AddressOf AnswerModal
                                tm.Start()
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ex
                                End Try
                                tm.Stop()
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    f.Dispose()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ' A window that never gives control back fails the test rather than stopping the run.
        If Not t.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The window still waits after 2 minutes.")
        If err Is Nothing Then err = ShownError
        If err IsNot Nothing Then Throw New Exception(err.ToString(), err)
    End Sub

    Private Sub AnswerModal(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Visible AndAlso f.Modal AndAlso f.GetType().Assembly Is GetType(Form).Assembly Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
                ' A file or folder dialog comes back OK only through its own button, as a user's pick.
                If Answer = DialogResult.OK AndAlso f.AcceptButton IsNot Nothing AndAlso text Is Nothing Then
                    f.BeginInvoke(New Action(AddressOf CType(f.AcceptButton, Button).PerformClick))
                Else
                    f.DialogResult = Answer
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Once a window of type T shows, act drives it and the window is closed, as a user would;
    ''' what act throws, Run throws again.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim tm As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                If f Is Nothing Then Return
                                tm.Stop()
                                Try
                                    act(f)
                                Catch ex As Exception
                                    If ShownError Is Nothing Then ShownError = ex
                                End Try
                                f.Close()
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Selects the entry as a user's pick would, and lets the window catch up.</summary>
    Public Sub Pick(combo As ComboBox, entry As String)
        combo.SelectedIndex = combo.FindStringExact(entry)
        Application.DoEvents()
    End Sub

    Public Function Entries(combo As ComboBox) As String()
        Return combo.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray()
    End Function

End Module
