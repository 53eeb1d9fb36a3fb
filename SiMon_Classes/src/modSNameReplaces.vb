Option Explicit On
Option Infer Off
Option Strict On

Public Module modSNameReplaces

    ''' <summary>
    ''' Replaces any DOTs (.) with an unterline (_).
    ''' </summary>
    Public Function ReplaceDotWithUnderscore(input As String) As String
        ' Every dot is replaced, e.g. "a.b.c" becomes "a_b_c"; Nothing input throws.
        Return input.Replace(".", "_")
    End Function

End Module
