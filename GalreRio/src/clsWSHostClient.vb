' Keeps the host's side of a WebSocket link to viewers, either through a router (relay) connection
' or directly to the viewer's external endpoint. Init starts a foreground thread running
' InitClient, which waits one second and then opens the router client or the direct client,
' depending on InitInfo.isRemoteConnection. When the router connection opens, the host sends
' step-3 punch-through info carrying its socket endpoints. A "tcppunch" reply at step 4 disposes
' the router client and starts the direct client on another thread. Both clients pass text frames
' to TextFrameCalc, activeClient points at whichever client was created last, and pinging runs
' only on the direct client.
Option Explicit On

Imports System.Net.WebSockets
Imports WebSockets.Client
Imports WebSockets.Common
Imports WebSockets.Common.Punchthrough
Imports WebSockets.Events
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Represents a WebSocket client used for the host viewer connections.
''' </summary>
Public Class clsWSHostClient
    Inherits clsWSBase

    ''' <summary>
    ''' Represents a WebSocket client that connects to the server's router.
    ''' </summary>
    Public MyWSRouterClient As WebSocketClient = Nothing
    ''' <summary>
    ''' Represents a WebSocket client that connects directly to the server, if in the local network.
    ''' </summary>
    Public MyWSLocalClient As WebSocketClientForServer = Nothing
    ''' <summary>
    ''' Holds the thread most recently started by Init or InitDirectClientThread. Each start
    ''' replaces this reference without waiting for the previous thread.
    ''' </summary>
    Public InitThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Punch-through state shared by both clients. It is set in the constructor, advanced to step 3
    ''' when the router opens, replaced by each received "tcppunch" payload, and read by
    ''' InitDirectClient for the endpoints it connects to.
    ''' </summary>
    Private myPunchtrough As clsPunchThroughHelper = Nothing

    Event ConnectTimeoutReached(sender As Object)

    ''' <summary>
    ''' A subscriber's exception is logged rather than left to escape onto the timer thread that
    ''' calls this method.
    ''' </summary>
    Private Sub OnConnectTimeoutReached()
        Try
            RaiseEvent ConnectTimeoutReached(Me)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new instance of a SiMon WebSocket client for the host connection.
    ''' </summary>
    ''' <param name="NewInitInfo"></param>
    ''' <param name="PunchInfo">Must be set if a direct connection should be established after a successful connection via the relay server.</param>
    Public Sub New(NewInitInfo As clsWSInitInfo, PunchInfo As clsPunchThroughHelper)
        MyBase.New(NewInitInfo)
        ' The type always starts as the router type, even though the client may switch to a direct
        ' link later. pingMessage is what the ping timer sends, and pingAnswer is matched in
        ' TextFrameCalc.
        Me.WSConnectionType = WSConnectionType.hostclientRouter
        Me.pingMessage = "hostviewerpingreq"
        Me.pingAnswer = "hostviewerpingansw"
        Me.myPunchtrough = PunchInfo
    End Sub

    Private _routerClientWasManuallyKilled As Boolean = False

    ''' <summary>
    ''' Contains info, if the host's remote client connection was manually killed for a switch to a direct connection (if possible).
    ''' </summary>
    Public Property routerClientWasManuallyKilled As Boolean
        Get
            Return _routerClientWasManuallyKilled
        End Get
        Set(value As Boolean)
            ' MyWSRouterClient_ConnectionClosed reads this flag, so a close caused by the switch
            ' to a direct link does not trigger a reconnect.
            _routerClientWasManuallyKilled = value
            OnPropertyChanged("routerClientWasManuallyKilled")
        End Set
    End Property

    Dim InitialConnectTimer As Threading.Timer = Nothing
    ''' <summary>
    ''' Given in milliseconds: a remote direct connection has 10000 ms (10 s) to open before
    ''' InitialConnectTimer_Elapsed gives up.
    ''' </summary>
    Dim InitialConnectTimerInterval As Integer = 10000

    Private Sub InitialConnectTimer_Elapsed(state As Object)
        Try
            ' The timer was created with equal due time and period, so it is disposed first to
            ' stop further ticks. Then the pending direct client is dropped and the timeout is
            ' reported.
            InitialConnectTimer.Dispose()
            MyWSLocalClient.Dispose()
            OnConnectTimeoutReached()
        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Inits the WSClient needed for the host's connection to the viewer (through the router OR directly)
    ''' </summary>
    ''' <param name="forceRouterConnection">Forces the remote websocket connection via Router: </param>
    Private Sub InitRouterClient(Optional forceRouterConnection As Boolean = False)
        Try
            If MyWSRouterClient IsNot Nothing Then
                Try
                    MyWSRouterClient.Dispose()
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If

            ' Any old router client is disposed before it is replaced, so a reconnect through Init
            ' does not leave two router sockets open. Handlers are attached before the blocking
            ' open so that events raised during it reach this class.
            MyWSRouterClient = New WebSocketClient(True, InitInfo.logginObj)
            ' activeClient decides which socket the ping timer's messages go through.
            Me.activeClient = MyWSRouterClient
            AddHandler MyWSRouterClient.TextFrame, AddressOf MyWSRouterClient_TextFrameReceived
            AddHandler MyWSRouterClient.ConnectionClosed, AddressOf MyWSRouterClient_ConnectionClosed
            AddHandler MyWSRouterClient.ConnectionOpened, AddressOf MyWSRouterClient_ConnectionOpened

            '' Use this towards the prod relay server (localhost websocket server for local testing)
            Dim WSURL = InitInfo.GetWSURL
            Dim wsUROBJ As New Uri(WSURL)

            ' OpenBlocking holds up the calling thread, which is why Init runs this method on its
            ' own thread.
            MyWSRouterClient.OpenBlocking(wsUROBJ, InitInfo.networkname, InitInfo.isHost, False, "", "", "*")

        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    Private Sub MyWSRouterClient_ConnectionOpened(sender As Object, e As ConnectionOpenedEventArgs)
        Try
            ' Step 3 records the router socket's service ID and its local and remote TCP
            ' endpoints, then sends them to the peer as "tcppunch", which can lead to a step-4
            ' reply.
            myPunchtrough.SetStep3(MyWSRouterClient.WebSocketServiceID, MyWSRouterClient._tcpClient.Client.LocalEndPoint, MyWSRouterClient._tcpClient.Client.RemoteEndPoint)
            sendTCPPunchInfo(myPunchtrough)

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Dim firstPing As Boolean = True

    ''' <summary>
    ''' The timer does not auto-reset, so each tick fires once and this handler re-arms it. While
    ''' skipPingTimer is set, ticks are put off without sending anything.
    ''' </summary>
    Private Sub WebSocketPingTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs)
        Try
            If skipPingTimer Then
                RestartPingTimerIfArmed()
                Exit Sub
            End If

            If WebSocketPingTimer IsNot Nothing Then
                WebSocketPingTimer.Stop()
                ' The timer is created with a 1000 ms interval, and from the first tick on the
                ' interval becomes PingTimerInterval.
                WebSocketPingTimer.Interval = PingTimerInterval

            End If
            If Not WasManuallyKilled AndAlso pingTimerActive Then
                Dim PingMsg As JObject = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(activeClient.WebSocketServiceID, pingMessage, "", "", "value", Nothing, Me.GetWSBase, False, False)
                SendWebSocket(PingMsg)

                RestartPingTimerIfArmed()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSRouterClient_ConnectionClosed(sender As Object, e As EventArgs)
        Try
            ' Only a close that was not caused by a manual kill or by the switch to direct
            ' restarts the whole sequence. Init repeats it, including the one-second delay.
            If Not WasManuallyKilled And Not routerClientWasManuallyKilled Then
                '' Websocket was not closed by SiMon itself, try to reconnect
                Init()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSRouterClient_TextFrameReceived(sender As Object, e As TextFrameEventArgs)
        Try
            TextFrameCalc(sender, e)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub TextFrameCalc(sender As Object, e As TextFrameEventArgs)
        Try
            RaiseEventTextReceived(sender, e)
            ' JObject.Parse throws on text that is not JSON. That exception is caught and logged
            ' below, after TextReceived has already been raised.
            Dim webSocketJ = JObject.Parse(e.Text)
            If webSocketJ IsNot Nothing Then
                RaiseEventJObjectReceived(sender, webSocketJ)
                Dim mValue As String = ""
                ' "m" names the message kind. Only the ping answer and "tcppunch" are acted on,
                ' and "v" carries the punch payload.
                If webSocketJ.TryGetValue("m", mValue) Then
                    Select Case mValue
                        Case pingAnswer
                            ' Stores the local time as seconds since DateTime.MinValue, that is
                            ' ticks divided by 10,000,000. For example, 36,000,000,000 ticks
                            ' becomes 3600.
                            LastReceivedPing = TimeSpan.FromTicks(DateTime.Now.Ticks).TotalSeconds
                            ConnectionUsable = True
                        Case "tcppunch"
                            Dim tcpValue As JToken = Nothing
                            If webSocketJ.TryGetValue("v", tcpValue) Then
                                Dim step3PunchInfo As clsPunchThroughHelper = clsPunchThroughHelper.Deserialize(Of clsPunchThroughHelper)(tcpValue.ToString)
                                ' The peer's helper replaces the local one, so InitDirectClient
                                ' connects using the endpoints the peer sent.
                                myPunchtrough = step3PunchInfo

                                Select Case step3PunchInfo.CurrentStep
                                    Case 4
                                        '' Kill Router connection
                                        routerClientWasManuallyKilled = True
                                        MyWSRouterClient.Dispose()

                                        '' Init Client to local network
                                        InitDirectClientThread()
                                    ' Any other step is stored in myPunchtrough but starts no
                                    ' action.
                                    Case Else
                                End Select


                            End If
                        Case Else

                    End Select
                End If
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub InitPunchThroughProcess()
        Try
            myPunchtrough = New clsPunchThroughHelper(InitInfo.networkname, MyWSRouterClient._tcpClient.Client.LocalEndPoint, MyWSRouterClient._tcpClient.Client.RemoteEndPoint)
            sendTCPPunchInfo(myPunchtrough)

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub sendTCPPunchInfo(info As clsPunchThroughHelper)
        Try
            ' The serialized helper goes under key "v", which matches what TextFrameCalc reads. It
            ' is always sent over the router client, whatever activeClient is.
            Dim sendInfoJ As JObject = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(MyWSRouterClient.WebSocketServiceID, "tcppunch", clsPunchThroughHelper.Serialize(info), "", "v", Nothing, Nothing, False, False)
            SendWebSocket(MyWSRouterClient, sendInfoJ)

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub InitDirectClient()
        Try

            ' A timeout timer is created only if none exists yet, and only for remote connections.
            ' A local connection gets no open timeout.
            If InitialConnectTimer Is Nothing Then
                If InitInfo.isRemoteConnection Then
                    InitialConnectTimer = New Threading.Timer(AddressOf InitialConnectTimer_Elapsed, Nothing, InitialConnectTimerInterval, InitialConnectTimerInterval)
                End If
            End If

            If MyWSLocalClient IsNot Nothing Then
                Try
                    MyWSLocalClient.Dispose()
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If

            MyWSLocalClient = New WebSocketClientForServer(True, InitInfo.logginObj)
            Me.activeClient = MyWSLocalClient

            AddHandler MyWSLocalClient.TextFrame, AddressOf MyWSLocalClient_TextFrameReceived
            AddHandler MyWSLocalClient.ConnectionClosed, AddressOf MyWSLocalClient_ConnectionClosed
            AddHandler MyWSLocalClient.ConnectionOpened, AddressOf MyWSLocalClient_ConnectionOpened

            ' Use this towards the prod relay server (localhost websocket server for local testing)

            Dim WSURL = InitInfo.GetWSURL
            Dim wsUROBJ As New Uri(WSURL)

            MyWSLocalClient.OpenBlocking(New Uri("ws://" & myPunchtrough.ClientExternalIP & ":" & CStr(myPunchtrough.ClientExternalPort) & "/simon"), InitInfo.networkname, False, False, myPunchtrough.HostInternalIP, CStr(myPunchtrough.HostInternalPort))
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSLocalClient_ConnectionOpened(sender As Object, e As ConnectionOpenedEventArgs)
        Try
            ' Opening in time cancels the pending timeout, so InitialConnectTimer_Elapsed does not
            ' dispose this client.
            If InitialConnectTimer IsNot Nothing Then InitialConnectTimer.Dispose()

            ' The ping timer is created once per instance. Its first tick comes after 1 s, and
            ' after that WebSocketPingTimer_Elapsed re-arms it.
            If WebSocketPingTimer Is Nothing Then
                WebSocketPingTimer = New Timers.Timer(1000)
                WebSocketPingTimer.AutoReset = False
                AddHandler WebSocketPingTimer.Elapsed, AddressOf WebSocketPingTimer_Elapsed
            End If

            ArmPingTimer()

            ' The connection is marked usable as soon as it opens, before any ping answer arrives.
            ConnectionUsable = True
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSLocalClient_ConnectionClosed(sender As Object, e As EventArgs)
        Try
            If WebSocketPingTimer IsNot Nothing Then
                ' Pinging stops while the connection is down. The reconnect below is skipped only
                ' when the whole client was killed, because routerClientWasManuallyKilled is not
                ' checked here.
                DisarmPingTimer()
            End If
            ConnectionUsable = False
            If Not WasManuallyKilled Then
                InitDirectClientThread()
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSLocalClient_TextFrameReceived(sender As Object, e As TextFrameEventArgs)
        Try
            TextFrameCalc(sender, e)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub InitClient()
        Try
            ' Every connection attempt waits one second first. This also spaces out the reconnects
            ' started from MyWSRouterClient_ConnectionClosed.
            System.Threading.Thread.Sleep(1000)

            If InitInfo.isRemoteConnection Then
                ' Remote hosts go through the router first. Local hosts connect directly at once,
                ' using the punch info given to the constructor.
                InitRouterClient(InitInfo.forceRouterConnection)
            Else
                InitDirectClient()
            End If


        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub InitDirectClientThread()
        Try
            InitThread = New Threading.Thread(Sub() Me.InitDirectClient())
            ' Foreground threads keep the process alive until the blocking open has returned.
            InitThread.IsBackground = False
            InitThread.Start()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Protected Overrides Sub Init()
        Try
            InitThread = New Threading.Thread(Sub() InitClient())
            InitThread.IsBackground = False
            InitThread.Start()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Protected Overrides Sub CloseAllConnections()
        Try
            ' The null-conditional calls cover a client that was never created.
            MyWSRouterClient?.Dispose()
            MyWSLocalClient?.Dispose()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
