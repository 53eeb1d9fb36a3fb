' Attribute for fields or properties that links each one to a clsDataKonfig.enumDKProperties
' entry, a SQL field name and an optional parsing routine. The constructor picks the parsing
' delegate from the requested parse type. For dontParse and any value not listed, parsingFunction
' stays Nothing, so code that reads the attribute must check for Nothing before invoking it.
Imports System.Runtime.CompilerServices

<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)> _
Public Class clsAttDKPropType
    Inherits Attribute

    Public _MyType As clsDataKonfig.enumDKProperties
    Public _SQLName As String = ""
    Public _EnumParse As enumParseType = enumParseType.dontParse
    Public parsingFunction As ParsingDelegate

    Public Delegate Function ParsingDelegate(input As Object, ByRef output As Object) As Boolean

    ''' <summary>
    ''' When SQLFieldName is not passed, the compiler fills it with the name of the member the
    ''' attribute is applied to (CallerMemberName). The SQL name therefore defaults to the field or
    ''' property name.
    ''' </summary>
    Public Sub New(prop As clsDataKonfig.enumDKProperties, Optional parse As enumParseType = enumParseType.dontParse, <CallerMemberName()> Optional SQLFieldName As String = "")
        _MyType = prop
        _SQLName = SQLFieldName
        _EnumParse = parse
        Select Case _EnumParse
            Case enumParseType.stringParse
                parsingFunction = AddressOf parse_string
            Case enumParseType.intParse
                parsingFunction = AddressOf parse_int
            Case enumParseType.doubleParse
                parsingFunction = AddressOf parse_double
            Case enumParseType.longParse
                parsingFunction = AddressOf parse_long
            Case enumParseType.dontParse
                parsingFunction = Nothing
            Case Else
                parsingFunction = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' The TryParse-based helpers return False on text they cannot read and leave result at the
    ''' type's default, so "12a" yields False and 0.
    ''' </summary>
    Public Shared Function parse_int(input As Object, ByRef result As Integer) As Boolean
        Return Integer.TryParse(input, result)
    End Function
    Public Shared Function parse_long(input As Object, ByRef result As Long) As Boolean
        Return Int64.TryParse(input, result)
    End Function
    Public Shared Function parse_double(input As Object, ByRef result As Double) As Boolean
        Return Double.TryParse(input, result)
    End Function
    ''' <summary>
    ''' Returns True for any non-Nothing input, because every object has a ToString text; a Nothing
    ''' input throws on ToString instead.
    ''' </summary>
    Public Shared Function parse_string(input As Object, ByRef result As String) As Boolean
        result = input.ToString
        Return True
    End Function

End Class
