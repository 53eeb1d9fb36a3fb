''' <summary>
''' Immutable message that carries a single log text, set once at construction.
''' </summary>
Public Class ConfigLogMessage
    Public ReadOnly Property LogData As String
    Public Sub New(logData As String)
        Me.LogData = logData
    End Sub
End Class
