' Converts bare line feeds to the platform newline while leaving existing CR LF pairs alone; one
' shared regex instance serves both the check and the replacement.
Imports System.Text.RegularExpressions

Public Class WhitespaceNormaliseService
    Implements IWhitespaceNormaliseService

    ''' <summary>
    ''' A lookbehind matches only LF not preceded by CR, e.g. "a\nb\r\nc" becomes "a\r\nb\r\nc" on
    ''' Windows.
    ''' </summary>
    Private Shared ReadOnly _FindNewLinesWithoutCarriageReturnRegex As Regex = New Regex("((?<!\r)\n)")

    Public Function HasNewLineCharactersToNormalise(input As String) As Boolean Implements IWhitespaceNormaliseService.HasNewLineCharactersToNormalise
        If String.IsNullOrWhiteSpace(input) Then Return False

        Return _FindNewLinesWithoutCarriageReturnRegex.IsMatch(input)
    End Function

    Public Function NormaliseNewLineCharacters(input As String) As String Implements IWhitespaceNormaliseService.NormaliseNewLineCharacters
        ' Whitespace-only input comes back unchanged, so a lone "\n" is not converted; the check
        ' above returns False for the same input, which keeps the two methods consistent.
        If String.IsNullOrWhiteSpace(input) Then Return input

        'This will replace all '\n' that are not preceded by '\r' with NewLine
        Dim matchEvaluator As MatchEvaluator = Function(m) Environment.NewLine
        Return _FindNewLinesWithoutCarriageReturnRegex.Replace(input, matchEvaluator)

    End Function
End Class
