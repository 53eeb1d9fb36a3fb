Imports SiMon_Classes
Imports WebSockets.Client
Imports WebSockets.Common
Imports System.Timers
Imports WebSockets.Events
Imports Newtonsoft.Json.Linq
Imports System.Threading

Public Class clsHostLogin
    Inherits RequestHandlerBase
    Implements IHostLogin

    Private ReadOnly _RouterURL As String
    Private ReadOnly _RouterPort As Int32
    Private ReadOnly _HostPort As Int32

    'Initialisation
    Public Sub New(routerURL As String, routerPort As Integer, hostPort As Integer, Optional sendMessages As Boolean = False, Optional timeoutInterval As Integer = 20000, Optional loggingSystem As String = "SiMonHostLogin")
        ' timeoutInterval is in milliseconds. The default of 20000 gives each wait 20 seconds.
        MyBase.New(timeoutInterval, sendMessages, loggingSystem)
        _RouterURL = routerURL
        _RouterPort = routerPort
        _HostPort = hostPort
    End Sub

    Public Function TryLogin(hostname As String, isRemote As Boolean, username As String, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Dim socket As IWebsocket = GetConnection(isRemote, hostname, _HostPort, options)

        ' This overload returns Nothing rather than a result object when no socket is available.
        If socket Is Nothing Then Return Nothing
        Return TryLogin(socket, username, password, options)
    End Function

    Public Function TryLogin(hostname As String, isRemote As Boolean, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Dim socket As IWebsocket = GetConnection(isRemote, hostname, _HostPort, options)

        If socket Is Nothing Then Return Nothing
        Return TryLogin(socket, username, password, options)
    End Function

    Public Function TryLogin(ip As Net.IPAddress, username As String, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        ' An IP address is always treated as a direct, non-router connection.
        Dim socket As IWebsocket = GetConnection(False, ip.ToString, _HostPort, options)

        If socket Is Nothing Then Return Nothing
        Return TryLogin(socket, username, password, options)
    End Function

    Public Function TryLogin(ip As Net.IPAddress, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Dim socket As IWebsocket = GetConnection(False, ip.ToString, _HostPort, options)

        If socket Is Nothing Then Return Nothing
        Return TryLogin(socket, username, password, options)
    End Function

    Public Function TryLogin(socket As IWebsocket, username As String, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        'Quick explanation. The hostinfo-request gets resolved only if the login-request returns the last needed value (a token). By doing this as a host-info-request
        'we guarantee that the command gets triggered only once. If we would trigger the host-info-reply directly on reception of the token we will ask for the host-info
        'multiple times, once for each screen we open - not only at different moments after the login, but for each screen
        If socket Is Nothing Then Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.SocketWasNull, UnsuccessfulHostRequestReason.Unknown)

        ResetStatusVariables()
        SetCancellationToken(options)

        'If we can't connect to the socket return try again
        If Not TryConnect(socket) Then
            ' The socket was created for this attempt and is not handed back to the caller, so it
            ' is closed here before the failure result is returned.
            socket.ManuallyClose()
            If WasOperationCancelled() Then Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.Cancelled, UnsuccessfulHostRequestReason.Unknown) _
            Else Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotConnectSocket, UnsuccessfulHostRequestReason.Unknown)
        End If

        ' TryConnect left _WebsocketAnswerWasReceived set to True. This reset keeps the connect
        ' phase's flags from counting as a reply in the login phase.
        ResetStatusVariables() 'reset all the status variables again before starting a new operation
        Dim loginRequest As clsLogin = New clsLogin(socket, _TimeoutInterval, _SendMessages, "SiMonLogin", options) 'use a separate sub-class for the login-request

        'With the login-request we authenticate and we trigger another login-request to fetch the host-info. This confirms the login and refreshes the screens
        Dim result = loginRequest.SendAndWaitForLoginRequest(socket, username, password)
        ' A failed login hands no socket back either, so it is closed here as on the connect-failure path.
        If Not result.WasSuccessful Then socket.ManuallyClose()
        Return result
    End Function

    Public Function TryLogin(socket As IWebsocket, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        'Quick explanation. The hostinfo-request gets resolved only if the login-request returns the last needed value (a token). By doing this as a host-info-request
        'we guarantee that the command gets triggered only once. If we would trigger the host-info-reply directly on reception of the token we will ask for the host-info
        'multiple times, once for each screen we open - not only at different moments after the login, but for each screen
        If socket Is Nothing Then Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.SocketWasNull, UnsuccessfulHostRequestReason.Unknown)

        ResetStatusVariables()
        SetCancellationToken(options)

        'If we can't connect to the socket return try again
        If Not TryConnect(socket) Then
            socket.ManuallyClose()
            If WasOperationCancelled() Then Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.Cancelled, UnsuccessfulHostRequestReason.Unknown) _
            Else Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotConnectSocket, UnsuccessfulHostRequestReason.Unknown)
        End If

        ResetStatusVariables() 'reset all the status variables again before starting a new operation
        Dim loginRequest As clsLogin = New clsLogin(socket, _TimeoutInterval, _SendMessages, "SiMonLogin", options) 'use a separate sub-class for the login-request

        'With the login-request we authenticate and we trigger another login-request to fetch the host-info. This confirms the login and refreshes the screens
        Dim result = loginRequest.SendAndWaitForLoginRequest(socket, username, password)
        ' A failed login hands no socket back either, so it is closed here as on the connect-failure path.
        If Not result.WasSuccessful Then socket.ManuallyClose()
        Return result
    End Function

    Private Function GetConnection(isRemote As Boolean, hostname As String, Optional hostport As Int32 = DefaultHostPort, Optional options As clsHostLoginOptions = Nothing) As IWebsocket
        Dim forceRouter As Boolean = False
        ' ForceRouter is False when no options are given, and it only reaches the socket on remote
        ' connections.
        If options IsNot Nothing Then forceRouter = options.ForceRouter
        Dim message = $"Init connection: [remote: {isRemote}]{If(isRemote, ", [router-url: " & _RouterURL & "], [router-port: " & _RouterPort & "], [force-router: " & forceRouter & "]", "")}, [hostname: {hostname}], [port: {hostport}]"
        Trace.TraceWarning(message)
        SendMessage(message, MessagePriority.Low)

        Dim initInfo As clsWSInitInfo
        ' A remote login connects to the router and passes the hostname as the network name, so
        ' hostport is not used. A local login uses the hostname as the target address together
        ' with hostport.
        If isRemote Then
            initInfo = New clsWSInitInfo() With {.isHost = False, .isRemoteConnection = True, .targetIP = _RouterURL, .targetPort = _RouterPort, .targetChannel = "router", .networkname = hostname, .forceRouterConnection = forceRouter}
        Else
            initInfo = New clsWSInitInfo() With {.isHost = False, .isRemoteConnection = False, .targetIP = hostname, .targetPort = hostport}
        End If
        Dim socket As clsWSClient = New clsWSClient(initInfo)

        Return socket
    End Function

    Private Function TryConnect(socket As IWebsocket) As Boolean
        Try
            ' Both handlers are attached before the timer starts and before InitConnection, so a
            ' connection reply that arrives at once is not missed.
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler socket.ConnectionStateChanged, AddressOf SocketConnectionStateChangedHandler

            Dim init As String = $"Trying to connect, waiting for either timeout ({_TimeoutInterval}ms), cancellation or connection response"
            SendMessage(init, MessagePriority.Low)
            Trace.TraceWarning(init)

            RestartTimer(_TimeoutTimer, _TimeoutInterval)
            socket.InitConnection()
            _ResetEvent.Wait(_CancellationToken)
        Catch ex As Exception
            LogError(ex)
        Finally
            ' The timer is stopped and the handlers detached on every path, so a late state change
            ' or timeout cannot set the reset event during the next wait on this instance.
            _TimeoutTimer.Stop()
            RemoveHandler socket.ConnectionStateChanged, AddressOf SocketConnectionStateChangedHandler
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
        End Try

        'After the reset event got triggered (either by a timeout, cancellation or socket-answer) determine if everything worked out
        Return EvaluateConnectionResult()
    End Function

    Private Function SendAndWaitForHostInfoRequest(socket As IWebsocket, hostname As String) As Boolean
        Try
            SendMessage("Trying to fetch host information, waiting for either timeout or connection response", MessagePriority.Low)
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
            RestartTimer(_TimeoutTimer, _TimeoutInterval)
            ' The GUID returned by SendHostInfoRequest is kept as the callback ID. It is Nothing
            ' if sending failed.
            _CurrentCallback = SendHostInfoRequest(socket, hostname)
            _ResetEvent.Wait(_CancellationToken)
        Catch ex As Exception
            LogError(ex)
        Finally
            _TimeoutTimer.Stop()
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            RemoveHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
        End Try

        'After the reset event got triggered (either by a timeout, cancellation or socket-answer) determine if everything worked out
        Return EvaluateConnectionResult()
    End Function
    Private Function SendHostInfoRequest(socket As IWebsocket, hostname As String) As String
        Try
            Dim wsGeneralObj As JObject = New JObject
            ' A fresh GUID per request lets the reply be matched to this request.
            Dim confirmUniqueID As String = Guid.NewGuid.ToString
            wsGeneralObj = GenerateJObjectForSiMonWebsocket(socket.GetActiveClient.WebSocketServiceID, "gethostendpointinformation", hostname, confirmUniqueID, "d", Nothing, socket.GetWSBase, False, False)
            socket.SendWebSocket(wsGeneralObj)
            Return confirmUniqueID
        Catch ex As Exception
            LogError(ex)
        End Try
        ' Reached only when building or sending the request threw an exception. The error has
        ' already been logged.
        Return Nothing
    End Function

    Private Sub SocketPropertyChangedHandler(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            _RequestSemaphore.Wait()
            If _TimeoutHasHappened Then Exit Sub
            If TypeOf (sender) IsNot IWebsocket Then Exit Sub
            Dim socket As IWebsocket = sender
            If String.Equals(e.PropertyName, "ConnectionUsable", StringComparison.InvariantCultureIgnoreCase) Then
                If socket.ConnectionUsable Then
                    _TimeoutTimer?.Stop()
                    _WebsocketAnswerWasReceived = True
                    _ResetEvent.Set()
                End If
            End If
        Finally
            _RequestSemaphore.Release()
        End Try

    End Sub
    Private Sub SocketConnectionStateChangedHandler(sender As Object, isConnected As Boolean)
        Try
            _RequestSemaphore.Wait()
            ' The semaphore orders this against the timeout handling. Once a timeout has been
            ' recorded, a later connection is ignored and the result stays a timeout.
            If _TimeoutHasHappened Then Exit Sub
            If TypeOf (sender) IsNot IWebsocket Then Exit Sub
            Dim socket As IWebsocket = sender
            ' A connected flag alone is not enough. The socket must also report ConnectionUsable
            ' before the wait is released as a success.
            If isConnected AndAlso socket.ConnectionUsable Then
                _TimeoutTimer?.Stop()
                _WebsocketAnswerWasReceived = True
                _ResetEvent.Set()
            End If
        Finally
            _RequestSemaphore.Release()
        End Try
    End Sub

    Private Sub WebsocketReceivedHandler(sender As Object, e As TextFrameEventArgs)
        Dim jsonString As String = e.Text
        Dim json As JObject = DirectCast(Newtonsoft.Json.JsonConvert.DeserializeObject(jsonString), JObject)

        Dim websocketTarget As JToken = json.GetValue("m")
        Dim websocketID As JToken = json.GetValue("c_id")

        Dim target As String = websocketTarget.ToString.ToLower

        ' We don't have to do anything with the host-infos. All is taken care of by the underlying host, websocket, devices

    End Sub

    Protected Overrides Sub ResetStatusVariables()
        MyBase.ResetStatusVariables()
    End Sub

    Private Function EvaluateConnectionResult() As Boolean
        ' The order of these checks sets the precedence: cancellation, then timeout, then a
        ' missing answer. Success is returned only when none of them applies.
        If WasOperationCancelled() Then 'now check the values that define if the request was successful
            SendMessage("Cancelled", MessagePriority.Low)
            Return False
        ElseIf _TimeoutHasHappened Then
            SendMessage("Timeout", MessagePriority.Low)
            Return False
        ElseIf Not _WebsocketAnswerWasReceived Then
            SendMessage("No answer received", MessagePriority.Low)
            Return False
        Else
            SendMessage("Connection response received", MessagePriority.Low)
            Return True
        End If
    End Function

#Region "Async functions and callbacks"
    <Diagnostics.DebuggerStepThrough>
    Public Async Function TryLoginAsync(profile As clsUserProfile, password As String, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        ' The profile counts as remote only when its ProfileType is remoteHost. Every other
        ' profile type connects directly.
        Return Await TryLoginAsync(profile.HostIdentifier, profile.ProfileType = UserProfileType.remoteHost, profile.LoginName, password, options)
    End Function

    <Diagnostics.DebuggerStepThrough>
    Public Async Function TryLoginAsync(profile As clsUserProfile, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return Await TryLoginAsync(profile.HostIdentifier, profile.ProfileType = UserProfileType.remoteHost, profile.LoginName, password, options)
    End Function

    <Diagnostics.DebuggerStepThrough>
    Public Async Function TryLoginAsync(hostname As String, isRemote As Boolean, username As String, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        ' TryLogin blocks while it waits, so it runs on a thread-pool thread here.
        ' ConfigureAwait(False) means the continuation does not return to the caller's context.
        Return Await Task.Run(Function() TryLogin(hostname, isRemote, username, password, options)).ConfigureAwait(False)
    End Function

    <Diagnostics.DebuggerStepThrough>
    Public Async Function TryLoginAsync(hostname As String, isRemote As Boolean, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return Await Task.Run(Function() TryLogin(hostname, isRemote, username, password, options)).ConfigureAwait(False)
    End Function

#End Region

End Class
