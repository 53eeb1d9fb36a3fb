' Adapts clsMainLogger to the ILogger interface, so info and errors go to its console and file
' outputs.
Imports SiMon_Logging

Public Class clsSimpleLogger
    Implements ILogger

    Private ReadOnly _Logger As clsMainLogger

    Public Sub New(loggingSystem As String,
                   Optional logConsole As Boolean = True,
                   Optional logFile As Boolean = True,
                   Optional platform As clsMainLogger.LoggerPlatform = clsMainLogger.LoggerPlatform.net)
        _Logger = New clsMainLogger(logConsole, logFile, loggingSystem, platform, True, Nothing)
    End Sub

    Public Sub LogInfo(msg As String) Implements ILogger.LogInfo
        If _Logger IsNot Nothing Then _Logger.LogInfo(msg)
    End Sub

    Public Sub LogError(ex As Exception) Implements ILogger.LogError
        If _Logger IsNot Nothing Then _Logger.LogError(ex)
    End Sub

    Public Sub LogDebug(msg As String) Implements ILogger.LogDebug
        ' Debug messages bypass clsMainLogger and reach neither console nor file; Debug.WriteLine
        ' only runs in builds with DEBUG defined.
        Debug.WriteLine(msg)
    End Sub

End Class
