' String helpers that tolerate Nothing: the comparison functions return False rather than throw,
' while padding and truncation produce fixed widths. The exception is FBStringToBool, which throws
' on text that is not a number.
Imports System.Runtime.CompilerServices

Public Module modStringExtensions

    <Extension()>
    Public Function EqualTo(s1 As String, s2 As String) As Boolean

        If s1 Is Nothing Then Return False
        If s2 Is Nothing Then Return False
        ' Strings of different lengths are treated as unequal before the case-insensitive culture
        ' comparison runs.
        If s1.Length <> s2.Length Then Return False
        Return s1.Equals(s2, StringComparison.InvariantCultureIgnoreCase)

    End Function

    <Extension()>
    Public Function ContainsInvariant(s1 As String, s2 As String) As Boolean

        ' A blank needle returns False, even though IndexOf would match an empty string at
        ' position 0.
        If String.IsNullOrWhiteSpace(s1) Then Return False
        If String.IsNullOrWhiteSpace(s2) Then Return False

        Return s1.IndexOf(s2, StringComparison.InvariantCultureIgnoreCase) >= 0

    End Function

    ''' <summary>
    ''' Der String wird nacht rechts (in Richtung Größer) mit Leerzeichen oder "ein anderes Format" aufgefüllt
    ''' </summary>
    ''' <param name="inputString"></param>
    ''' <param name="desiredLength"></param>
    ''' <param name="fillCharacter"></param>
    <Runtime.CompilerServices.Extension()>
    Public Function SizeStringToLength(inputString As String, desiredLength As Integer, Optional fillCharacter As Char = Chr(32), Optional rightAligned As Boolean = False) As String

        ' Null or whitespace input gives only fill characters, so whitespace content is discarded.
        If String.IsNullOrWhiteSpace(inputString) Then Return New String(fillCharacter, desiredLength)

        ' Text that is too long is cut, so the result always has exactly desiredLength characters.
        ' For example, "ab" with length 5, fill '0' and right alignment gives "000ab".
        If inputString.Length > desiredLength Then inputString = inputString.Substring(0, desiredLength)

        If rightAligned = True Then
            Return $"{New String(fillCharacter, (desiredLength - inputString.Length))}{inputString}"
        Else
            Return $"{inputString}{New String(fillCharacter, (desiredLength - inputString.Length))}"
        End If

    End Function

    <Extension()>
    Public Function IsNullOrEmpty(valueString As String) As Boolean

        Return String.IsNullOrEmpty(valueString)

    End Function

    <Extension()>
    Public Function IsNullOrWhiteSpace(valueString As String) As Boolean

        Return String.IsNullOrWhiteSpace(valueString)

    End Function

    <Extension()>
    Public Function EqualsOneOf(valueString As String, ParamArray compareValues() As String) As Boolean

        If String.IsNullOrWhiteSpace(valueString) = True Then Return False
        If compareValues Is Nothing OrElse compareValues.Length <= 0 Then Return False

        For Each compareValue As String In compareValues

            ' Blank candidates are skipped, so they can never match.
            If String.IsNullOrWhiteSpace(compareValue) = True Then

            ElseIf String.Equals(valueString, compareValue, StringComparison.OrdinalIgnoreCase) = True Then

                Return True

            End If

        Next

        Return False

    End Function

    <Extension()>
    Public Function Truncate(valueString As String, maxLength As Integer, Optional truncationSuffix As String = "") As String

        ' For Nothing the comparison is Nothing, which counts as False, so Nothing is returned.
        ' The suffix is added after cutting, which makes the result maxLength plus the suffix's
        ' length.
        If valueString?.Length > maxLength Then
            Return valueString.Substring(0, maxLength) & truncationSuffix
        Else
            Return valueString
        End If

    End Function

    <Extension()>
    Public Function FBStringToBool(valueString As String) As Boolean

        ' Only the integer 1 gives True, while "0" and "2" give False. Text that is not an integer
        ' throws instead of returning False.
        Dim myInt As Integer = Integer.Parse(valueString)
        Return (myInt = 1)

    End Function

    <Extension()>
    Public Function SQLStringToBool(valueString As String) As Boolean

        Dim myBoolean As Boolean = False

        ' Accepts only "True" or "False" in any letter case, so "1" gives False.
        If Boolean.TryParse(valueString, myBoolean) = False Then
            Return False
        Else
            Return myBoolean
        End If

    End Function

End Module
