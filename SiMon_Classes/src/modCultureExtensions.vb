' Formats and parses numbers and dates in a fixed German culture, so the result does not depend on
' the machine's regional settings. The To... functions write strings, and the From... and
' TryParse... functions read them back. The parsing functions never throw on bad input: they fall
' back to a default value or return False.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Public Module modCultureExtensions

    ''' <summary>
    ''' Shared by the parsing and formatting functions, and by other code that reads timestamps from
    ''' websocket lines. With this culture the comma is the decimal separator.
    ''' </summary>
    Public ReadOnly _WebsocketCulture As CultureInfo = New CultureInfo("de-DE")
    Public ReadOnly _ViewerInputCulture As CultureInfo = New CultureInfo("de-DE")

    <Extension()>
    Public Function ToWebsocketString(value As Double) As String

        Return value.ToString(_WebsocketCulture)

    End Function

    <Extension()>
    Public Function ToWebsocketString(value As DateTime) As String

        Return value.ToString(_WebsocketCulture)

    End Function

    <Extension()>
    Public Function ToViewerInputString(value As Double) As String

        Return value.ToString(_WebsocketCulture)

    End Function

    <Extension()>
    Public Function ToViewerInputString(value As DateTime) As String

        Return value.ToString(_WebsocketCulture)

    End Function

    <Extension()>
    Public Function FromWebsocketToDouble(value As String, Optional defaultIfNotParsable As Double = 0) As Double

        Dim myValue As Double = defaultIfNotParsable

        ' NumberStyles.Any also allows group separators and a currency symbol, so "1.234,5" parses
        ' to 1234.5.
        If Double.TryParse(value, NumberStyles.Any, _WebsocketCulture, myValue) = True Then
            Return myValue
        Else
            Return defaultIfNotParsable
        End If

    End Function

    <Extension()>
    Public Function FromWebsocketToDateTime(value As String, Optional defaultIfNotParsable As DateTime? = Nothing) As DateTime?

        Dim myResult As DateTime?
        Dim myParsedDate As DateTime = DateTime.MinValue

        If DateTime.TryParse(value, _WebsocketCulture, DateTimeStyles.None, myParsedDate) = True Then
            myResult = myParsedDate
        Else
            ' Gives the caller's default when it was supplied, and Nothing otherwise.
            myResult = If(defaultIfNotParsable.HasValue, defaultIfNotParsable, Nothing)
        End If

        Return myResult

    End Function

    <Extension()>
    Public Function TryParseDoubleForViewerCulture(stringValue As String, ByRef resultValue As Double) As Boolean

        ' Blank input leaves the result at zero, and a failed parse also leaves it at zero.
        resultValue = 0

        If String.IsNullOrWhiteSpace(stringValue) = True Then
            Return False
        Else
            Return Double.TryParse(stringValue, NumberStyles.Any, _ViewerInputCulture, resultValue)
        End If

    End Function

    <Extension()>
    Public Function TryParseDateTimeForViewerCulture(stringValue As String, ByRef resultValue As DateTime) As Boolean

        ' Blank input leaves the current time in resultValue. Text that is not blank but cannot be
        ' parsed leaves DateTime.MinValue, because TryParse overwrites the value.
        resultValue = DateTime.Now

        If String.IsNullOrWhiteSpace(stringValue) = True Then
            Return False
        Else
            Return DateTime.TryParse(stringValue, _ViewerInputCulture, DateTimeStyles.None, resultValue)
        End If

    End Function

End Module
