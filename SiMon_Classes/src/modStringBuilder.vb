' Produces a text listing of numbered parameter properties, found by reflection, with one aligned
' name and value line per property.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Reflection
Imports System.Text

Friend Module modStringBuilder

    ''' <summary>
    ''' Gets a formatted text with the values of the parameters used for the given clsTelegramm item.
    ''' </summary>
    Public Function GetFormattedParamValues(item As IParamName, paramNameFormat As String, maxParamCount As Integer) As String


        Dim result As New StringBuilder

        ' Names are left-aligned and padded to 20 characters, so the colons line up for names up
        ' to that length.
        Dim valueFormat As String = "{0, -20}: {1}"

        Dim t As Type = item.GetType

        If t Is Nothing Then Return ""

        For i As Integer = 1 To maxParamCount

            ' With paramNameFormat "Param{0}" and maxParamCount 3, the properties Param1, Param2
            ' and Param3 are looked up; any that do not exist are skipped.
            Dim paramName As String = String.Format(paramNameFormat, i)
            Dim propi As PropertyInfo = t.GetProperty(paramName)

            If propi IsNot Nothing Then

                Dim value As Object = propi.GetValue(item)
                Dim strValue As String = If(Not value Is Nothing, value.ToString, "")
                Dim fStrValue As String = If(String.IsNullOrWhiteSpace(strValue) = True, "<no value>", strValue)

                result.AppendFormat(valueFormat, paramName, fStrValue).AppendLine()

            End If

        Next

        Return result.ToString

    End Function

End Module
