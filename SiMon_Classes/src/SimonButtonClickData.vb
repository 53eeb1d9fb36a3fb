''' <summary>
''' Read-only description of a click target: schema name, grid name and replace strings. ToString
''' renders all three and joins the replaces with '|', so {"a","b"} shows as Replaces: 'a|b'.
''' </summary>
Public Class SimonButtonClickData
    Public ReadOnly Property SchemaName As String
    Public ReadOnly Property TargetGrid As String
    Public ReadOnly Property Replaces As String()

    Public Sub New(schemaName As String, targetGrid As String, replaces As String())
        _SchemaName = schemaName
        _TargetGrid = targetGrid
        _Replaces = replaces
    End Sub

    Public Overrides Function ToString() As String
        Return $"TargetSchema: '{SchemaName}', TargetGrid: '{TargetGrid}', Replaces: '{String.Join("|", Replaces)}'"
    End Function

End Class
