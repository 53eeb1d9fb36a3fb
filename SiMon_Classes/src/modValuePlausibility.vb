' Validates a configuration value's text against its declared type, mostly by attempting a parse
' and discarding the parsed result.
Option Explicit On
Option Infer Off
Option Strict On

Public Module modValuePlausibility

    ''' <summary>
    ''' Checks whether a DK value matches the DK-type and its specific semantic.
    ''' </summary>
    Public Function HasDKValueCorrectFormat(dkValueType As clsDataKonfig.DataKonfigTyp, value As String) As Boolean

        ' Nothing is rejected for every type, including _String and _XAML.
        If value Is Nothing = True Then
            Return False
        End If

        Select Case dkValueType

            Case clsDataKonfig.DataKonfigTyp._Integer
                ' The helpers return a boxed Boolean, which CBool unboxes.
                Return CBool(TryParseLong(value))
            Case clsDataKonfig.DataKonfigTyp._Bool
                ' _Bool accepts any integer text, e.g. "0", "1" or "-5", but not "True".
                Return CBool(TryParseInteger(value))
            Case clsDataKonfig.DataKonfigTyp._Numeric
                Return CBool(TryParseDouble(value))
            Case clsDataKonfig.DataKonfigTyp._String
                'Each string is allowed
                Return True
            Case clsDataKonfig.DataKonfigTyp._DateTime
                ' Parsing follows the current culture, so the same text can pass on one machine
                ' and fail on another.
                Return DateTime.TryParse(value, Nothing)
            Case clsDataKonfig.DataKonfigTyp._nix
                'Data value can never be set on _nix DKs.
                Return False

            Case clsDataKonfig.DataKonfigTyp._XAML
                ' XAML content is accepted without inspection.
                Return True

            Case Else
                Return False

        End Select

        Return False

    End Function

    Private Function TryParseLong(value As String) As Object
        Return Long.TryParse(value, Nothing)
    End Function

    Private Function TryParseInteger(value As String) As Object
        Return Integer.TryParse(value, Nothing)
    End Function

    Private Function TryParseDouble(value As String) As Object

        Return Double.TryParse(value, Nothing)
    End Function

End Module
