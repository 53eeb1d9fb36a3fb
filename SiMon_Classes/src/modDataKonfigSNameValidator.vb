' Validates short names with one precompiled regex; null or blank input is rejected before any
' match is tried.
Imports System.Text.RegularExpressions

Public Module modDataKonfigSNameValidator

    ''' <summary>
    ''' '_a' passes, while 'a' fails because two characters are the minimum, and so does '1a'.
    ''' </summary>
    Private Const _ValidSNamePattern As String = "^[A-Za-z_][A-Za-z0-9_]+$"
    Private ReadOnly _ValidSNameRegex As Regex = New Regex(_ValidSNamePattern)
    Public Function IsValidSName(dksname As String) As Boolean
        If (String.IsNullOrWhiteSpace(dksname)) Then
            Return False
        End If

        Return _ValidSNameRegex.IsMatch(dksname)
    End Function

End Module
