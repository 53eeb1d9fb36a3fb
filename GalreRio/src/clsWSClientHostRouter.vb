' Keeps a host-to-router WebSocket connection alive with a single client that reconnects on close.
' Init starts a foreground thread running InitClient. InitClient waits one second, disposes any
' previous client and opens a new one, blocking until the open attempt completes. Once open, a
' one-shot timer sends pings repeatedly. Each ping answer marks the connection usable. A close
' disarms the timer and, unless WasManuallyKilled is set, starts Init again, so failed connects
' repeat at roughly one-second spacing.
Imports WebSockets.Common
Imports WebSockets.Common.Punchthrough
Imports WebSockets.Client
Imports System.Threading
Imports WebSockets.Server
Imports SiMon_Classes
Imports Newtonsoft.Json.Linq

Public Class clsWSClientHostRouter
    Inherits clsWSBase

    Public MyWSClient As WebSocketClient = Nothing
    Public InitThread As Thread = Nothing

    ''' <summary>
    ''' Sets identity and ping vocabulary only; Init starts the connection.
    ''' </summary>
    Sub New(ByVal NewInitInfo As clsWSInitInfo)
        MyBase.New(NewInitInfo)

        SetConnectionInformation(enumConnectionInformation.wsConnInfo_disconnected)

        WSConnectionType = WSConnectionType.hostclientRouter

        pingMessage = "hostrouterpingreq"
        pingAnswer = "routerhostpingansw"

    End Sub


    Private Sub InitClient()
        Try
            SetConnectionInformation(enumConnectionInformation.wsConnInfo_tryingToConnectToRouter)
            ' The one-second pause sets the spacing between reconnect attempts, since every close
            ' leads back here through Init.
            Thread.Sleep(1000)
            If MyWSClient IsNot Nothing Then
                Try
                    MyWSClient.Dispose()
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If
            MyWSClient = New WebSocketClient(True, InitInfo.logginObj)
            activeClient = MyWSClient
            AddHandler MyWSClient.TextFrame, AddressOf MyWSClient_TextFrameReceived
            AddHandler MyWSClient.ConnectionClosed, AddressOf MyWSClient_ConnectionClosed
            AddHandler MyWSClient.ConnectionOpened, AddressOf MyWSClient_ConnectionOpened
            Dim wsuri = New System.Uri(InitInfo.GetWSURL)
            ' Unlike the viewer client, this passes the network filter from AllowedCrossNetworks.
            MyWSClient.OpenBlocking(wsuri, InitInfo.networkname, True, False, "", "", InitInfo.AllowedCrossNetworks)

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The timer is created once and re-armed on every open. AutoReset is off, so each arm yields a
    ''' single Elapsed call.
    ''' </summary>
    Private Sub MyWSClient_ConnectionOpened(sender As Object, e As WebSockets.Events.ConnectionOpenedEventArgs)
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
    ''' The first tick comes after 1000 ms; later ticks use PingTimerInterval. The timer is stopped
    ''' before each send and handed to RestartPingTimerIfArmed afterwards.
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
                Dim pingjobj = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(MyWSClient.WebSocketServiceID, pingMessage)
                SendWebSocket(pingjobj)
                RestartPingTimerIfArmed()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' ConnectionUsable is cleared on every close. It becomes true again only when a ping answer
    ''' arrives on the new connection.
    ''' </summary>
    Private Sub MyWSClient_ConnectionClosed(sender As Object, e As EventArgs)
        Try
            If WebSocketPingTimer IsNot Nothing Then
                DisarmPingTimer()
            End If

            ConnectionUsable = False
            If Not WasManuallyKilled Then
                Init()
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raw text is raised before parsing, so a frame that is not JSON still reaches text listeners
    ''' before the parse error is logged.
    ''' </summary>
    Private Sub MyWSClient_TextFrameReceived(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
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
                            ConnectionUsable = True


                        Case Else

                    End Select
                End If
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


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
    ''' The dispose call is inside the Try, so closing before InitClient created a client only logs
    ''' an error.
    ''' </summary>
    Protected Overrides Sub closeAllConnections()
        Try
            MyWSClient.Dispose()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
