Imports SiMon_Classes
Imports WebSockets.Client
Imports System.Threading
Imports WebSockets.Common

''' <summary>
''' A handler class to log the host in to a router via websockets
''' </summary>
Public Class clsRouterLogin
    Inherits RequestHandlerBase
    Implements IRouterLogin

    Private ReadOnly _URL As String
    Private ReadOnly _Port As Integer
    Private ReadOnly _Network As String
    Private ReadOnly _Channel As String

    ''' <summary>
    ''' Initializes a new routerlogin instance
    ''' </summary>
    ''' <param name="url">URL of the wewbsocket server / router</param>
    ''' <param name="port">Port of the wewbsocket server / router</param>
    ''' <param name="channel">The router channel</param>
    ''' <param name="network">The router network</param>
    ''' <param name="timeoutInterval">Timeout interval in ms</param>
    ''' <param name="sendMessages">Flag if status messages should be sent via event or not</param>
    ''' <param name="loggingSystem">Which logging system name to be used for logging</param>
    Public Sub New(url As String, port As Integer, channel As String, network As String, Optional timeoutInterval As Integer = 10000, Optional sendMessages As Boolean = False, Optional loggingSystem As String = "RouterLogin")
        MyBase.New(timeoutInterval, sendMessages, loggingSystem)
        _URL = url
        _Port = port
        _Network = network
        _Channel = channel
    End Sub


    ''' <summary>
    ''' Creates a new socket to connect to the router as defined in the ctor
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateRouterConnection() As IWebsocket
        Dim InitObj As New clsWSInitInfo With {
            .isHost = True,
            .isRemoteConnection = True, 'we need to set this to true since we are connecting to a protected location at the router at the moment
            .targetIP = _URL,
            .targetPort = _Port,
            .targetChannel = _Channel,
            .networkname = _Network
        }

        Return New clsWSClientHostRouter(InitObj)
    End Function


    ''' <summary>
    ''' Blocks the calling thread until the connection handler or the timeout handler sets the
    ''' reset event, or the token is cancelled. The outcome is read from the status flags
    ''' afterwards, not from the wait itself.
    ''' </summary>
    Private Function TryConnect(socket As IWebsocket) As Boolean
        Try
            ' Handlers are attached per attempt and removed in Finally, so repeated calls on
            ' the same instance never stack duplicate callbacks.
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler socket.ConnectionStateChanged, AddressOf SocketConnectionStateChangedHandler
            SendMessage("Trying to connect, waiting for either timeout, cancellation or connection response")
            ' The timer starts before InitConnection, so a connection that never reports back
            ' still ends through the timeout handler.
            RestartTimer(_TimeoutTimer, _TimeoutInterval)

            socket.InitConnection()

            'Lets wait for either timeout, cancellation or until the token was set in the connection response handler
            _ResetEvent.Wait(_CancellationToken)
        Catch ex As Exception
            ' Cancelling the token makes Wait throw OperationCanceledException, which is
            ' logged here; EvaluateConnectionResult still reports it as cancelled.
            LogError(ex)
        Finally
            _TimeoutTimer.Stop()
            RemoveHandler socket.ConnectionStateChanged, AddressOf SocketConnectionStateChangedHandler
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
        End Try

        Return EvaluateConnectionResult()
    End Function

    Private Sub SocketConnectionStateChangedHandler(sender As Object, isConnected As Boolean)
        Try
            ' The timeout handler takes the same semaphore, so a connect and a timeout
            ' arriving together are handled one after the other and only the first one counts.
            _RequestSemaphore.Wait()

            If _TimeoutHasHappened Then
                'do not set the resetevent here, the timeout handler has already done so
                Return
            End If

            Dim socket = TryCast(sender, IWebsocket)

            If socket Is Nothing Then
                Return
            End If

            ' Only a connection that is both connected and usable ends the wait. A disconnect
            ' notification is ignored and leaves the outcome to the timeout or cancellation.
            If isConnected AndAlso socket.ConnectionUsable Then
                _TimeoutTimer?.Stop()
                _WebsocketAnswerWasReceived = True
                _ResetEvent.Set()
            End If
        Finally
            _RequestSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: cancellation wins over timeout and timeout wins over an answer, so a
    ''' connect that arrives after the timeout still returns False.
    ''' </summary>
    Private Function EvaluateConnectionResult() As Boolean
        If WasOperationCancelled() Then
            SendMessage("Cancelled")
            Return False
        End If

        If _TimeoutHasHappened Then
            SendMessage("Timeout")
            Return False
        End If

        If Not _WebsocketAnswerWasReceived Then
            SendMessage("No answer received")
            Return False
        End If

        SendMessage("Connection response received")
        Return True
    End Function

    ''' <summary>
    ''' Tries to connect to the given routeradress/port
    ''' </summary>
    ''' <param name="token">cancellation token to cancel the operation</param>
    ''' <returns>A result telling if it was successfull, with the connected socket</returns>
    Public Async Function TryConnect(Optional token As CancellationToken = Nothing, Optional timeoutInterval As Integer = Integer.MinValue) As Task(Of clsRouterLoginResultArgs) Implements IRouterLogin.TryConnect
        Dim RouterSocket As IWebsocket = CreateRouterConnection()

        If RouterSocket Is Nothing Then
            'we cant proceed here
            Return New clsRouterLoginResultArgs(False, Nothing)
        End If

        ' This must run before SetCancellationToken, because it clears the token and turns
        ' cancellation off.
        ResetStatusVariables()
        SetCancellationToken(token)

        ' Integer.MinValue means no value was given, and zero or negative values are ignored.
        ' A new interval stays in effect for later calls on this instance.
        If timeoutInterval <> Integer.MinValue AndAlso timeoutInterval > 0 Then _TimeoutInterval = timeoutInterval

        ' On failure the socket is closed here, so the caller gets either a connected socket
        ' or Nothing.
        If Not TryConnect(RouterSocket) Then
            'the websocket could not connect, the timeout has expired or the operation was cancelled, return nothing then
            RouterSocket.ManuallyClose()
            Return New clsRouterLoginResultArgs(False, Nothing)
        End If


        ResetStatusVariables()

        ' Nothing is awaited, so the whole attempt runs synchronously on the caller's thread.
        Await Task.CompletedTask

        Return New clsRouterLoginResultArgs((RouterSocket IsNot Nothing), RouterSocket)
    End Function
End Class
