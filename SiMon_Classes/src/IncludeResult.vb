''' <summary>
''' Read-only pair of a schema string and a replaces string, fixed when the object is constructed.
''' </summary>
Public Class IncludeResult
    Public ReadOnly Property Schema As String
    Public ReadOnly Property Replaces As String

    Sub New(schema As String, replaces As String)
        _Schema = schema
        _Replaces = replaces
    End Sub

End Class
