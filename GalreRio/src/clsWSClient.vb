' Keeps a viewer-side WebSocket connection to a host, either through a router or directly, by
' switching between two WebSocketClient instances. Init starts a foreground thread running
' InitClient. For a remote connection in the firstinit state, or when router use is forced,
' InitClient opens the router client; otherwise it opens the direct client. On the router, the
' first ping answer asks whether the host offers punch-through. The reply either keeps the router
' (UseRouterConnection) or exchanges "tcppunch" messages until step 4. At step 4 the router client
' is disposed and a direct client dials the host's external endpoint. The ping timer, activeClient
' and the connection flags are shared by both paths.
Imports WebSockets.Common
Imports WebSockets.Common.Punchthrough
Imports WebSockets.Client
Imports System.Threading
Imports WebSockets.Server
Imports SiMon_Classes
Imports Newtonsoft.Json.Linq

Public Class clsWSClient
    Inherits clsWSBase

    ''' <summary>
    ''' Router and direct clients are replaced, never reused: each Init path disposes the old
    ''' instance and creates a fresh one with new event handlers.
    ''' </summary>
    Public MyWSRouterClient As WebSocketClient = Nothing
    Public MyWSLocalClient As WebSocketClient = Nothing
    Public InitThread As Thread = Nothing

    ''' <summary>
    ''' Holds the last punch-through state, either built locally or deserialised from a "tcppunch"
    ''' message. When it is set, InitDirectClient dials the host's external endpoint instead of the
    ''' configured URL.
    ''' </summary>
    Dim myPunchtrough As clsPunchThroughHelper = Nothing

    ''' <summary>
    ''' Date.MinValue means no direct attempt is being timed. It is set on the first remote direct
    ''' attempt and cleared when a direct connection opens or the fallback triggers.
    ''' </summary>
    Private InitialConnectTime As DateTime = Date.MinValue
    ''' <summary>
    ''' Window after the first direct attempt during which a closed direct connection is retried
    ''' directly before falling back to the router.
    ''' </summary>
    Private InitialConnectTimeOffset As TimeSpan = New TimeSpan(0, 0, 10)

    ''' <summary>
    ''' firstinit makes InitClient choose the router for remote connections. reinitlocal marks a
    ''' direct attempt that closed before ever opening. reconnectlocal marks a direct connection
    ''' that did open.
    ''' </summary>
    Private currentConnectionState As enumWSState = enumWSState.unknown
    ''' <summary>
    ''' Once true, a router ping answer marks the connection usable instead of starting the
    ''' punch-through query.
    ''' </summary>
    Private UseRouterConnection As Boolean = False

    ''' <summary>
    ''' Set just before the router client is disposed for the punch-through handoff. The router
    ''' close handler then neither disarms the ping timer nor reconnects.
    ''' </summary>
    Private _routerClientWasManuallyKilled As Boolean = False
    ''' <summary>
    ''' Only sets identity and ping vocabulary; no connection is attempted until Init runs.
    ''' </summary>
    Sub New(ByVal NewInitInfo As clsWSInitInfo)
        MyBase.New(NewInitInfo)

        SetConnectionInformation(enumConnectionInformation.wsConnInfo_disconnected)

        WSConnectionType = WSConnectionType.clientHost

        pingMessage = "viewerpingreq"
        pingAnswer = "hostpingansw"

        currentConnectionState = enumWSState.firstinit

    End Sub

    Private Sub InitialConnectTimer_Elapsed(ByVal state As Object)
        Try

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raises a property-changed notification on every set, even when the value is unchanged.
    ''' </summary>
    Public Property routerClientWasManuallyKilled As Boolean
        Get
            Return _routerClientWasManuallyKilled
        End Get
        Set(value As Boolean)
            _routerClientWasManuallyKilled = value
            OnPropertyChanged("routerClientWasManuallyKilled")
        End Set
    End Property

    ''' <summary>
    ''' Runs on the Init thread because OpenBlocking does not return until the open attempt
    ''' completes. activeClient is switched first, so pings go to this client.
    ''' </summary>
    Private Sub InitRouterClient()
        Try
            SetConnectionInformation(enumConnectionInformation.wsConnInfo_tryingToConnectToRouter)
            If MyWSRouterClient IsNot Nothing Then
                Try
                    MyWSRouterClient.Dispose()
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If
            MyWSRouterClient = New WebSocketClient(True, InitInfo.logginObj)
            activeClient = MyWSRouterClient
            AddHandler MyWSRouterClient.TextFrame, AddressOf MyWSRouterClient_TextFrameReceived
            AddHandler MyWSRouterClient.ConnectionClosed, AddressOf MyWSRouterClient_ConnectionClosed
            AddHandler MyWSRouterClient.ConnectionOpened, AddressOf MyWSRouterClient_ConnectionOpened
            Dim wsuri = New System.Uri(InitInfo.GetWSURL)
            MyWSRouterClient.OpenBlocking(wsuri, InitInfo.networkname, InitInfo.isHost, False, "", "", "*")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The timer field is shared with the direct client. It is created once with AutoReset off, so
    ''' each arm produces one Elapsed call.
    ''' </summary>
    Private Sub MyWSRouterClient_ConnectionOpened(sender As Object, e As WebSockets.Events.ConnectionOpenedEventArgs)
        Try
            If WebSocketPingTimer Is Nothing Then
                WebSocketPingTimer = New Timers.Timer(1000)
                WebSocketPingTimer.AutoReset = False
                AddHandler WebSocketPingTimer.Elapsed, AddressOf WebSocketPingTimer_Elapsed
            End If
            ArmPingTimer()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first tick comes after 1000 ms; afterwards the interval is set to PingTimerInterval. The
    ''' timer is stopped before sending, and RestartPingTimerIfArmed is called after each ping.
    ''' </summary>
    Private Sub WebSocketPingTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs)
        Try
            If skipPingTimer Then
                RestartPingTimerIfArmed()
                Exit Sub
            End If


            If WebSocketPingTimer IsNot Nothing Then
                WebSocketPingTimer.Stop()
                WebSocketPingTimer.Interval = PingTimerInterval

            End If
            If Not WasManuallyKilled AndAlso pingTimerActive Then
                ' The service ID comes from activeClient, so the ping follows whichever client
                ' Init created last.
                Dim pingjobj = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(activeClient.WebSocketServiceID, pingMessage, "", "", "value", Nothing, GetWSBase())
                SendWebSocket(pingjobj)
                RestartPingTimerIfArmed()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' When routerClientWasManuallyKilled is set, the timer is left armed and no reconnect happens,
    ''' because the direct client is taking over.
    ''' </summary>
    Private Sub MyWSRouterClient_ConnectionClosed(sender As Object, e As EventArgs)
        Try
            If WebSocketPingTimer IsNot Nothing AndAlso Not routerClientWasManuallyKilled Then
                DisarmPingTimer()
            End If
            If Not WasManuallyKilled And Not routerClientWasManuallyKilled Then
                ConnectionUsable = False
                Init()
            Else

            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The router and direct clients both funnel frames into TextFrameCalc, so message handling
    ''' does not depend on the path.
    ''' </summary>
    Private Sub MyWSRouterClient_TextFrameReceived(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
        Try
            TextFrameCalc(sender, e)
        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' The raw text event is raised before parsing. A frame that is not JSON still reaches text
    ''' listeners; JObject.Parse then throws and the error is logged.
    ''' </summary>
    Private Sub TextFrameCalc(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
        Try
            RaiseEventTextReceived(sender, e)
            Dim receivedJObject = JObject.Parse(e.Text)
            If receivedJObject IsNot Nothing Then
                RaiseEventJObjectReceived(sender, receivedJObject)
                Dim msgOrig As String = ""
                If receivedJObject.TryGetValue("m", msgOrig) Then
                    Select Case msgOrig
                        Case pingAnswer
                            ' Stored as seconds elapsed since DateTime ticks began, in local time.
                            LastReceivedPing = TimeSpan.FromTicks(DateTime.Now.Ticks).TotalSeconds
                            ' On the router path, only the first ping answer after a (re)connect
                            ' sends the punch-through query; firstPing is reset to true whenever
                            ' the direct client closes.
                            If UseRouterConnection Then
                                ConnectionUsable = True
                            Else
                                If firstPing Then
                                    firstPing = False
                                    If MyWSRouterClient IsNot Nothing Then
                                        Dim pingjobj = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(MyWSRouterClient.WebSocketServiceID, "hostpunchthroughinformation")
                                        SendWebSocket(MyWSRouterClient, pingjobj)
                                    End If

                                End If
                            End If

                        Case "hostpunchthroughinformation"
                            Dim hostPunchtInfo As Boolean = False
                            If receivedJObject.TryGetValue("v", hostPunchtInfo) Then
                            End If

                            ' forceRouterConnection overrides the host's answer, so the router is
                            ' kept even if the host offers punch-through.
                            If InitInfo.forceRouterConnection Then
                                hostPunchtInfo = False
                            End If

                            If hostPunchtInfo Then
                                InitPunchThroughProcess()
                            Else
                                UseRouterConnection = True
                                ConnectionUsable = True
                            End If

                        ' The whole helper state travels as serialised JSON under "v" and replaces
                        ' myPunchtrough. Only step 4 triggers an action here; every other step
                        ' just stores the state.
                        Case "tcppunch"
                            Dim tcpValue As JToken = Nothing
                            If receivedJObject.TryGetValue("v", tcpValue) Then
                                Dim pt = clsPunchThroughHelper.Deserialize(Of clsPunchThroughHelper)(tcpValue.ToString())
                                myPunchtrough = pt
                                Select Case myPunchtrough.CurrentStep
                                    Case 4
                                        ' The flag must be set before Dispose so that the
                                        ' resulting close event does not restart the router
                                        ' connection.
                                        routerClientWasManuallyKilled = True
                                        MyWSRouterClient.Dispose()
                                        InitDirectClientThread()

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

    ''' <summary>
    ''' Seeds the punch-through with the router socket's local and remote endpoints, so it must run
    ''' while MyWSRouterClient is connected.
    ''' </summary>
    Private Sub InitPunchThroughProcess()
        Try
            myPunchtrough = New clsPunchThroughHelper(InitInfo.networkname, MyWSRouterClient._tcpClient.Client.LocalEndPoint, MyWSRouterClient._tcpClient.Client.RemoteEndPoint)
            sendTCPPunchInfo(myPunchtrough)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub sendTCPPunchInfo(ByVal info As clsPunchThroughHelper)
        Try
            Dim pingjobj = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(MyWSRouterClient.WebSocketServiceID, "tcppunch", clsPunchThroughHelper.Serialize(Of clsPunchThroughHelper)(info), "", "v")

            SendWebSocket(MyWSRouterClient, pingjobj)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reset to true before each reconnect from the direct close handler.
    ''' </summary>
    Private firstPing As Boolean = True
    Private Sub InitDirectClient()
        Try

            ' Only the first attempt of a series starts the clock, so repeated retries do not
            ' extend the 10-second window.
            If InitialConnectTime = Date.MinValue AndAlso InitInfo.isRemoteConnection Then
                InitialConnectTime = DateTime.Now()
            End If

            If MyWSLocalClient IsNot Nothing Then
                Try
                    MyWSLocalClient.Dispose()
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If
            MyWSLocalClient = New WebSocketClient(True, InitInfo.logginObj)
            activeClient = MyWSLocalClient

            AddHandler MyWSLocalClient.TextFrame, AddressOf MyWSLocalClient_TextFrameReceived
            AddHandler MyWSLocalClient.ConnectionClosed, AddressOf MyWSLocalClient_ConnectionClosed
            AddHandler MyWSLocalClient.ConnectionOpened, AddressOf MyWSLocalClient_ConnectionOpened

            Dim wsurl = InitInfo.GetWSURL()
            Dim wsuri = New System.Uri(wsurl)
            Trace.TraceInformation("Client trying to connect to uri: {0}", wsuri)
            If myPunchtrough Is Nothing Then
                SetConnectionInformation(enumConnectionInformation.wsConnInfo_tryingToConnectLocal)
                MyWSLocalClient.OpenBlocking(wsuri, InitInfo.networkname, False, False, "", "", "*")
            Else
                SetConnectionInformation(enumConnectionInformation.wsConnInfo_tryingToConnectPunchThrough)

                MyWSLocalClient.OpenBlocking(New Uri("ws://" + myPunchtrough.HostExternalIP + ":" + CStr(myPunchtrough.HostExternalPort) + "/simon"), InitInfo.networkname, False, False, myPunchtrough.ClientInternalIP, CStr(myPunchtrough.ClientInternalPort), "*")
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A successful direct open ends the timing window and marks the state reconnectlocal. A later
    ''' close therefore starts a new window without setting UseRouterConnection.
    ''' </summary>
    Private Sub MyWSLocalClient_ConnectionOpened(sender As Object, e As WebSockets.Events.ConnectionOpenedEventArgs)
        Try
            currentConnectionState = enumWSState.reconnectlocal
            If InitialConnectTime <> Date.MinValue Then
                InitialConnectTime = Date.MinValue
            End If
            If WebSocketPingTimer Is Nothing Then
                WebSocketPingTimer = New Timers.Timer(1000)
                WebSocketPingTimer.AutoReset = False
                AddHandler WebSocketPingTimer.Elapsed, AddressOf WebSocketPingTimer_Elapsed
            End If
            ArmPingTimer()
            ConnectionUsable = True
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' For local (non-remote) connections it simply reconnects directly. For remote ones, repeated
    ''' direct failures lead back to the router.
    ''' </summary>
    Private Sub MyWSLocalClient_ConnectionClosed(sender As Object, e As EventArgs)
        Try
            If Not InitInfo.isRemoteConnection Then
                ConnectionUsable = False
                If WebSocketPingTimer IsNot Nothing Then
                    DisarmPingTimer()
                End If
                If Not WasManuallyKilled Then
                    firstPing = True
                    Init()
                End If
            Else


                ' A first direct attempt that closes without opening moves from firstinit to
                ' reinitlocal. Without that, InitClient would pick the router again at once.
                If currentConnectionState = enumWSState.firstinit Then
                    currentConnectionState = enumWSState.reinitlocal
                End If

                ConnectionUsable = False
                If WebSocketPingTimer IsNot Nothing Then
                    DisarmPingTimer()
                End If

                ' Example: the first attempt is at t=0 and a close comes at t=4 s, so the client
                ' retries directly. A close at t=11 s passes t+10, so the state is reset to
                ' firstinit. If it was reinitlocal, UseRouterConnection is also set and the next
                ' Init stays on the router.
                If InitialConnectTime <> Date.MinValue Then
                    If InitialConnectTime.Add(InitialConnectTimeOffset) < DateTime.Now Then
                        InitialConnectTime = Date.MinValue
                        routerClientWasManuallyKilled = False
                        MyWSLocalClient.Dispose()
                        If currentConnectionState = enumWSState.reinitlocal Then
                            UseRouterConnection = True

                        End If
                        currentConnectionState = enumWSState.firstinit

                    End If
                End If



                ' Init runs after the state changes above, so InitClient sees the updated
                ' currentConnectionState.
                If Not WasManuallyKilled Then
                    firstPing = True
                    Init()
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MyWSLocalClient_TextFrameReceived(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
        Try
            TextFrameCalc(sender, e)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the settings once, then routes to the router or direct path according to
    ''' currentConnectionState.
    ''' </summary>
    Private Sub InitClient()
        Try
            Thread.Sleep(1)
            Dim localRemoteConnectionBool = InitInfo.isRemoteConnection
            Dim forceRouterConnection = InitInfo.forceRouterConnection
            If localRemoteConnectionBool Then
                If currentConnectionState = enumWSState.firstinit OrElse forceRouterConnection Then
                    InitRouterClient()
                Else
                    InitDirectClient()
                End If
            Else
                InitDirectClient()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs InitDirectClient on its own foreground thread, so the blocking open does not stall the
    ''' frame handler that triggered it.
    ''' </summary>
    Private Sub InitDirectClientThread()
        Try
            InitThread = New Thread(AddressOf InitDirectClient)
            InitThread.IsBackground = False
            InitThread.Start()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Non-background threads keep the process alive while a blocking connect is pending.
    ''' </summary>
    Protected Overrides Sub init()

        Try
            SetConnectionInformation(enumConnectionInformation.wsConnInfo_inInit)
            InitThread = New Thread(AddressOf InitClient)
            InitThread.IsBackground = False
            InitThread.Start()
        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' The null-conditional calls allow closing when either client was never created.
    ''' </summary>
    Protected Overrides Sub closeAllConnections()
        Try
            MyWSRouterClient?.Dispose()
            MyWSLocalClient?.Dispose()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
