' Scales a frequency by a multiplier picked from the family name n and model name i, then
' truncates it to an integer; any pair not listed gives 0.
Imports System.Math

Module OscDiv

    Function osc_frequency(ByVal osc_freq As Single, ByVal n As String, ByVal i As String, ByVal k As String) As Integer
        Dim t As Single = 0
        If n = "DC6288" Then
            If i = "DC6288FT" Or i = "DC6288FO" Then
                ' Adding 0.5 before the truncation at the end rounds to the nearest whole number
                ' for non-negative input: 1.25 × 30 = 37.5, plus 0.5 is 38.0, which returns 38.
                t = (osc_freq * 30 + 0.5)
            End If
        ElseIf n = "DC6388" Then
            If i = "DC6388FD" Or i = "DC6388F30" Or i = "DC6388FL32" Then
                t = (osc_freq * 30 + 0.5)
            End If
        ElseIf n = "DC6688" Then
            If (i = "DC6688BT") Or (i = "DC6688F2SPN") Or (i = "DC6688F2STR") Or
               (i = "DC6688F2SEN") Or (i = "DC6688FST") Or (i = "DC6688FLP") Or
               (i = "DC6688F2SER") Or (i = "DC6688F2T") Or (i = "DC6688FSE") Or
               (i = "DC6688FLT") Or (i = "DC6688FLE") Or (i = "DC6688F4SE") Or
               (i = "DC6688F2SCN") Or (i = "DC6688FLX") Or (i = "DC6688FSX") Or
               (i = "DC6688FLB") Or (i = "DC6688FSB") Then
                t = (osc_freq * 30 + 0.5)
            ElseIf i = "DC6688F05S" Then
                ' No 0.5 is added here, so the result is truncated rather than rounded: 1.01 × 158
                ' = 159.58 returns 159.
                t = (osc_freq * 158.0)
            End If
        ElseIf n = "DC6088" Then
            If i = "DC6088F5" Then
                t = (osc_freq * 42.0)
            End If
        End If

        ' Int rounds toward negative infinity before CInt converts the value, so a negative t such
        ' as -2.3 becomes -3.
        osc_frequency = CInt(Int(t))
    End Function

End Module
