''' <summary>
''' Forwards log calls to System.Diagnostics.Trace: info and debug messages both become trace
''' information, and exceptions are traced in full through ToString.
''' </summary>
Public Class TraceLogger
    Implements ILogger

    Public Sub LogInfo(msg As String) Implements ILogger.LogInfo
        Trace.TraceInformation(msg)
    End Sub

    Public Sub LogError(ex As Exception) Implements ILogger.LogError
        Trace.TraceError(ex.ToString())
    End Sub

    Public Sub LogDebug(msg As String) Implements ILogger.LogDebug
        Trace.TraceInformation(msg)
    End Sub
End Class
