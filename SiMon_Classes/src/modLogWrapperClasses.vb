Friend Module modLogWrapperClasses
    ''' <summary>
    ''' Der Systemname wird in jeder Ausgabe dokumentiert, um die Ausgabe im Hostlogging zuordnen zu können
    ''' </summary>
    Private Const _SystemName As String = "SiMonClasses"

    ''' <summary>
    ''' Initialisierung des Loggers
    ''' </summary>
    ''' <param name="pushAction">Callback für Host-Logginginformationen. Initialisierung mit Null unterdrückt die Fehlerausgabe am Client</param>
    ''' <param name="canPushFunc">Callback für "Online-Function". Ist diese nicht initialisiert, wird immer Online signalisiert. Weicht diese in der Ausführung ab, wird der Push unterdrückt und (wenn im Konsolen- und/oder Datei-Log eingestellt) im Log hinterlegt</param>
    ''' <param name="logConsole">Loggen der erlgten Ausgaben in der Konsole</param>
    ''' <param name="logFile">Loggen der erlgten Ausgaben in die Standard-Logfiles</param>
    Public Sub InitialiseLogger(pushAction As Action(Of String), canPushFunc As Func(Of Boolean), Optional logConsole As Boolean = True, Optional logFile As Boolean = True)
        ' Replaces the whole logger, so every later LogError and LogInfo goes to the new instance.
        _LogWrapper = New clsPushLogger(_SystemName, pushAction, canPushFunc, logConsole, logFile, False)
    End Sub

    ''' <summary>
    ''' Die Info-Callback stellt Ausgaben aus der Logging-Klasse parallel zur Verfügung. Diese werden unabhängig vom Pushen an die Clients und immer unmittelbar durchgereicht.
    ''' </summary>
    ''' <param name="infoCallback">Callback-Target, um Hostlogging-Daten zu senden</param>
    Public Sub InitInfoLoggingCallback(infoCallback As Action(Of HostLoggingItem))
        ' Nothing is ignored, so the callback set before stays in place. By default that is the
        ' no-op.
        If Not infoCallback Is Nothing Then
            _InfoCallback = infoCallback
        End If
    End Sub

    ''' <summary>
    ''' Loggen einer aufgetretenen Exception
    ''' </summary>
    ''' <param name="ex">Exception</param>
    ''' <param name="pushToClients">Optionales Unterdrücken des Versandes an verbudnene Clients</param>
    Public Sub LogError(ex As Exception, Optional pushToClients As Boolean = True)
        ' The info callback gets every error whatever pushToClients says. It is stamped with local
        ' time from DateTime.Now.
        _LogWrapper.LogError(ex, pushToClients)
        _InfoCallback?.Invoke(New HostLoggingItem(_SystemName, ex, DateTime.Now))
    End Sub

    ''' <summary>
    ''' Generische Info-Ausgabe/Logging
    ''' </summary>
    ''' <param name="info">Auszugebender String</param>
    ''' <param name="pushToClients">Optionales Unterdrücken des Versandes an verbudnene Clients</param>
    Public Sub LogInfo(info As String, Optional pushToClients As Boolean = True)
        ' As with errors, the info callback receives the message even when pushing to clients is
        ' suppressed.
        _LogWrapper.LogInfo(info, pushToClients)
        _InfoCallback?.Invoke(New HostLoggingItem(_SystemName, info, DateTime.Now, False))
    End Sub

    ''' <summary>
    ''' Starts as a no-op so that logging works before InitInfoLoggingCallback is called.
    ''' </summary>
    Private _InfoCallback As Action(Of HostLoggingItem) = Sub(message As HostLoggingItem)
                                                          End Sub


    ''' <summary>
    ''' Default logger with no push or online callbacks and with console and file logging on. It is
    ''' used until InitialiseLogger replaces it.
    ''' </summary>
    Private _LogWrapper As New clsPushLogger(_SystemName, Nothing, Nothing, True, True, False)
End Module
