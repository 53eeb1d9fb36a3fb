''' <summary>
''' Defines whether this setting should be used for printing and with which print expression
''' </summary>
Public Class PrintSettingsAttribute
    Inherits Attribute
    Public Property Ignore As Boolean = False
    Public Property PrintExpression As String = String.Empty
    ''' <summary>
    ''' An empty or whitespace print expression makes GetPrintableString fall back to the property
    ''' name.
    ''' </summary>
    Public Sub New(Optional ignore As Boolean = False, Optional printExpression As String = "")
        Me.Ignore = ignore
        Me.PrintExpression = printExpression
    End Sub
End Class
