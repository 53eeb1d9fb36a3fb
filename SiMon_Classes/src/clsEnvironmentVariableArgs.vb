''' <summary>
''' Event data holding one environment variable's name and value.
''' </summary>
Public Class clsEnvironmentVariableArgs
    Inherits EventArgs

    Public Property Variable As String
    Public Property Value As String

End Class
