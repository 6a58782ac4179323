Option Explicit On

Imports System.Windows.Forms
Imports System.IO
Module frm_login
    ''' <summary>
    ''' These are the accepted login keys. Typed text is compared with them directly.
    ''' </summary>
    Public Const pw_Evririx As String = "<PASSWORD_1>"
    Public Const pw_IC_develop As String = "<PASSWORD_2>"
    Public Const pw_Guest As String = ""
    Public Const pw_Ixnonia As String = "<PASSWORD_3>"
    Public Const pw_Dalrodex As String = "<PASSWORD_4>"
    Public Const pw_Macro As String = "<PASSWORD_5>"
    Public Const pw_TestBoard As String = "<PASSWORD_6>"
    Public Const pw_Garvedex As String = "<PASSWORD_7>"

    ''' <summary>
    ''' SelectAccountName pairs these display names one-to-one with the keys above.
    ''' </summary>
    Public Const an_Evririx As String = "Evririx"
    Public Const an_IC_develop As String = "Test version! not MP"
    Public Const an_Guest As String = ""
    Public Const an_Ixnonia As String = "Ixnonia"
    Public Const an_Dalrodex As String = "Dalrodex"
    Public Const an_Macro As String = "Kestrel"
    Public Const an_TestBoard As String = "Factory Test"
    Public Const an_Garvedex As String = "GarveDex"

    ''' <summary>
    ''' Holds the accepted key itself, not a display name.
    ''' </summary>
    Public Account As String

    Public Const PUID_Evririx As Short = 255S
    Public Const PUID_DalrodexHK As Short = 1S
    Public Const PUID_Reserved As Short = 0S

    ''' <summary>
    ''' Reset to 0 when the dialog loads and set to 1 only by a path that accepts and closes it.
    ''' </summary>
    Public frm_login_closed As Long

    Public Sub ChkAccount(ByRef Frm As Form, ByVal k As String)
        ' pw_Guest is not among the keys compared. On a match, the flag and Account are set before
        ' Frm closes, so callers see the new values when the dialog returns.
        If (k = pw_IC_develop) Or (k = pw_Evririx) Or (k = pw_Ixnonia) Or (k = pw_Dalrodex) Or (k = pw_Macro) Or (k = pw_TestBoard) Or (k = pw_Garvedex) Then
            frm_login_closed = 1
            Account = k
            Frm.Close()
        Else
            DisplayErrMessage(ShowMsgMode, "Wrong Username!", sFile_SYS, ErrLineNo, 0, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when Account matches none of the keys.
    ''' </summary>
    Public Function SelectAccountName() As String
        If (Account = pw_IC_develop) Then
            Return an_IC_develop
        ElseIf (Account = pw_Evririx) Then
            Return an_Evririx
        ElseIf (Account = pw_Ixnonia) Then
            Return an_Ixnonia
        ElseIf (Account = pw_Dalrodex) Then
            Return an_Dalrodex
        ElseIf (Account = pw_Macro) Then
            Return an_Macro
        ElseIf (Account = pw_TestBoard) Then
            Return an_TestBoard
        ElseIf (Account = pw_Garvedex) Then
            Return an_Garvedex
        Else
            Return ""
        End If
    End Function

    Public Sub Chk_AcctFile()
        ' Account becomes the development key without a dialog, and is left unchanged otherwise.
        If File.Exists(ProgramDirectoryPath & "\develop.tmp") Then Account = pw_IC_develop
    End Sub

End Module
