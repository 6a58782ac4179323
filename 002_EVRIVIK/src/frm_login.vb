''' <summary>
''' Holds the current account value and a set of named string constants. Chk_AcctFile sets Account
''' to IC_develop when a marker .tmp file exists in ProgramDirectoryPath.
''' </summary>
Module frm_login

    Public Account As String

    Public Const Evririx = "dcmango"
    Public Const IC_develop = "develop"
    Public Const Guest = ""

    Public Const Ixnonia = "crazy"
    Public Const Dalrodex = "rtc25"
    Public Const Macro = "mtl09"
    Public Const TestBoard = "apple"

    Public Sub Chk_AcctFile()
        If System.IO.File.Exists(ProgramDirectoryPath & "\" & Chr(100) & Chr(101) & Chr(118) & Chr(101) & Chr(108) & Chr(111) & Chr(112) & Chr(46) & "tmp") Then
            Account = IC_develop
        End If
    End Sub

End Module
