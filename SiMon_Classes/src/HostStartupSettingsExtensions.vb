' Builds a one-line summary of a HostStartupSettings instance by reflecting over its public
' properties. PrintSettingsAttribute can drop a property or replace its label. AppendWithSeparator
' joins the pieces so that the first entry gets no leading separator.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text

Public Module HostStartupSettingsExtensions
    ''' <summary>
    ''' The returned string will iterate over all public properties and add each property name and its value
    ''' </summary>
    <Extension>
    Public Function GetPrintableString(ByVal settings As HostStartupSettings) As String

        Dim stringBuilder As New StringBuilder

        For Each propertyInfo In settings.GetType.GetProperties()
            Dim printSettingsAttribute = propertyInfo.GetCustomAttribute(Of PrintSettingsAttribute)
            Dim hasCustomAttribute = printSettingsAttribute IsNot Nothing
            If hasCustomAttribute AndAlso printSettingsAttribute.Ignore Then
                Continue For
            End If

            Dim printText = propertyInfo.Name
            If hasCustomAttribute AndAlso Not String.IsNullOrWhiteSpace(printSettingsAttribute.PrintExpression) Then
                printText = printSettingsAttribute.PrintExpression
            End If

            ' Boolean options print as a bare label and only when true, so false flags do not
            ' appear in the output at all.
            If propertyInfo.PropertyType Is GetType(Boolean) Then
                Dim booleanValue = CBool(propertyInfo.GetValue(settings))
                If booleanValue = False Then
                    Continue For
                End If

                stringBuilder.AppendWithSeparator(printText)
            Else

                ' Other types print as label and value, and only null values or blank text are
                ' skipped. So the empty-string defaults of WebIP and the others never show, but a
                ' GlobalDebugMode of 0 still prints as "Debug: 0".
                Dim value = propertyInfo.GetValue(settings)
                If value Is Nothing Then
                    Continue For
                End If

                Dim valueAsString As String = value.ToString()
                If String.IsNullOrWhiteSpace(valueAsString) Then
                    Continue For
                End If

                ' The second call always sees a non-empty builder, so the value is joined to its
                ' label with ': ' rather than the default comma.
                stringBuilder.AppendWithSeparator(printText).AppendWithSeparator(valueAsString, ": ")
            End If
        Next

        Return stringBuilder.ToString()
    End Function

    <Extension>
    Public Function AppendWithSeparator(ByVal builder As StringBuilder, ByVal text As String, Optional ByVal separator As String = ", ") As StringBuilder

        ' The separator is added only after existing text, so an empty builder starts without one.
        If builder.Length > 0 Then
            builder.Append(separator)
        End If
        builder.Append(text)

        Return builder
    End Function
End Module
