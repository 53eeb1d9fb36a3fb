' Sends one init request over a websocket and blocks the caller until a matching answer arrives,
' the timeout timer fires, or the token is cancelled. The calling thread clears the status flags,
' attaches a timer handler and a text handler, sends the request, then waits on a reset event. The
' two handlers compete under a shared lock, and the first to record its outcome in the flags
' signals the event. After the wait, those flags pick the result object, and the finally block
' stops the timer and detaches both handlers. Status text goes to trace output and to the optional
' progress reporter.
Imports System.Threading
Imports SiMon_Classes
Imports WebSockets.Common

Public Class clsInitRequest : Implements IInitRequest
    Private ReadOnly _Socket As IWebsocket
    Private ReadOnly _RequestEnumValue As clsCacheBase.WebsocketMessageType
    Private ReadOnly _RequestString As String
    Private ReadOnly _Progress As System.IProgress(Of ProgressArgs)
    Private ReadOnly _AddTimestampToProgress As Boolean
    Private ReadOnly _Logger As ILogger
    Private ReadOnly _Token As CancellationToken
    ''' <summary>
    ''' Makes the timer and receive handlers take turns, so only one of them records an outcome
    ''' before the event is set.
    ''' </summary>
    Private ReadOnly _RequestLock As New Object
    ''' <summary>
    ''' Set by either handler; the sending thread blocks on it until then.
    ''' </summary>
    Private ReadOnly _ResetEvent As New ManualResetEventSlim()

    Private _TimeoutTimer As New Timers.Timer()
    Private _TimeoutInterval As Integer
    Private _TimeoutHasHappened As Boolean

    Private _WebsocketAnswerWasReceived As Boolean
    Private _WebsocketAnswerItem As Newtonsoft.Json.Linq.JObject
    Private _WebsocketAnswerText As String

    Public Event StatusMessage(sender As Object, message As String)

    Public Sub New(socket As IWebsocket, initRequest As clsCacheBase.WebsocketMessageType,
                   token As CancellationToken,
                   Optional progress As IProgress(Of ProgressArgs) = Nothing,
                   Optional timeoutIntervalInMS As Integer = 10000)
        _Token = token
        _Socket = socket
        _RequestEnumValue = initRequest
        ' The enum description is both the "m" value sent and the value an incoming frame's "m"
        ' must match, ignoring case.
        _RequestString = initRequest.GetEnumDescription
        _Progress = progress
        ' A zero or negative timeout becomes Integer.MaxValue, so passing 0 gives a timer of about
        ' 24.8 days instead of one that fires at once.
        _TimeoutInterval = If(timeoutIntervalInMS <= 0, Integer.MaxValue, timeoutIntervalInMS)
        _Logger = New clsSimpleLogger("SiMonInitRequest", True, True, SiMon_Logging.clsMainLogger.LoggerPlatform.Windows)
    End Sub

    Public Function SendAndWaitForInitRequest() As clsInitRequestResultArgs Implements IInitRequest.SendAndWaitForInitRequest
        Try
            SendMessage("Trying to send init request and waiting for answer")
            ' Flags and the event are cleared before the handlers attach, so an outcome from an
            ' earlier call cannot end this wait.
            ResetStatusVariables()
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler _Socket.TextReceived, AddressOf WebsocketReceivedHandler
            ' The timer starts before the request is sent, so the timeout covers both sending and
            ' waiting.
            RestartTimer(_TimeoutTimer, _TimeoutInterval)

            Dim additionalParameters As New Dictionary(Of String, String) From {
                {"version", 1.ToString()}}

            Dim itemToSend = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(_Socket.GetActiveClient.WebSocketServiceID, _RequestString, "", "", "value", additionalParameters, _Socket.GetWSBase, False, False)
            _Socket.SendWebSocket(itemToSend)
            SendMessage("Request sent, waiting for answer")
            ' Returns once a handler sets the event; cancellation makes Wait throw
            ' OperationCanceledException, which is caught below.
            _ResetEvent.Wait(_Token)
            SendMessage("Finished waiting")

            ' Cancellation is checked first, then timeout, then whether an answer was stored.
            If _Token.IsCancellationRequested Then
                SendMessage("Cancelled")
                Return New clsInitRequestResultArgs(clsInitRequestResultArgs.UnsuccessfulInitRequestReason.Cancelled)
            ElseIf _TimeoutHasHappened Then
                SendMessage("Timeout")
                Return New clsInitRequestResultArgs(clsInitRequestResultArgs.UnsuccessfulInitRequestReason.Timeout)
            Else
                If _WebsocketAnswerWasReceived = False Then
                    SendMessage("No answer received")
                    Return New clsInitRequestResultArgs(clsInitRequestResultArgs.UnsuccessfulInitRequestReason.NoPayload)
                Else
                    If _WebsocketAnswerItem IsNot Nothing Then
                        SendMessage("Init successful")
                        Return New clsInitRequestResultArgs(_WebsocketAnswerText, _WebsocketAnswerItem)
                    End If
                End If
            End If
        Catch ex As OperationCanceledException When _Token.IsCancellationRequested
            SendMessage("Cancelled")
            Return New clsInitRequestResultArgs(clsInitRequestResultArgs.UnsuccessfulInitRequestReason.Cancelled)
        Catch ex As Exception
            LogError(ex)
        Finally
            ' Runs on every path, so handlers attached by a later call are not added on top of
            ' these.
            _TimeoutTimer.Stop()
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            RemoveHandler _Socket.TextReceived, AddressOf WebsocketReceivedHandler
        End Try
        Return New clsInitRequestResultArgs(clsInitRequestResultArgs.UnsuccessfulInitRequestReason.Unknown)
    End Function

    Private Sub TimeoutTimerElapsedHandler(sender As Object, e As Timers.ElapsedEventArgs)
        ' Lock-free early exit; the flag is checked again inside the lock because the receive
        ' handler may set it between the two checks.
        If _WebsocketAnswerWasReceived Then
            Exit Sub
        End If

        SyncLock _RequestLock
            If _WebsocketAnswerWasReceived Then
                Exit Sub
            End If

            ' A cancelled wait is not recorded as a timeout; the token itself wakes the waiting
            ' thread.
            If _Token.IsCancellationRequested Then
                Exit Sub
            End If

            _TimeoutHasHappened = True
            _ResetEvent.Set()
            _TimeoutTimer?.Stop()
        End SyncLock
    End Sub

    Private Sub WebsocketReceivedHandler(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
        Dim msg As String = e.Text
        If String.IsNullOrWhiteSpace(msg) Then
            Exit Sub

        Else
            ' Frames without an "m" field, or whose "m" differs from the request string, are
            ' ignored, so unrelated traffic does not end the wait.
            Dim typedMsg = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(msg), Newtonsoft.Json.Linq.JObject)
            Dim tokenM As Newtonsoft.Json.Linq.JToken = typedMsg.GetValue("m")
            If tokenM Is Nothing Then
                Exit Sub
            Else
                Dim m As String = tokenM.ToString()
                Dim id As Newtonsoft.Json.Linq.JToken = typedMsg.GetValue("c_id")

                If Not String.Equals(m, _RequestString, StringComparison.OrdinalIgnoreCase) Then
                    Exit Sub
                End If

                ' Same double check as the timer handler: once a timeout is recorded, a late
                ' answer is dropped.
                If _TimeoutHasHappened Then
                    Exit Sub
                End If

                SyncLock _RequestLock
                    If _TimeoutHasHappened Then
                        Exit Sub
                    End If

                    If _Token.IsCancellationRequested Then
                        Exit Sub
                    End If


                    _WebsocketAnswerText = msg
                    _WebsocketAnswerItem = typedMsg
                    _WebsocketAnswerWasReceived = True
                    _ResetEvent.Set()
                End SyncLock
            End If
        End If
    End Sub

    Private Sub ResetStatusVariables()
        _TimeoutHasHappened = False
        _WebsocketAnswerWasReceived = False
        _WebsocketAnswerItem = Nothing
        _ResetEvent.Reset()
    End Sub

    ''' <summary>
    ''' Stops the timer first, so the full interval is counted from this call.
    ''' </summary>
    Private Sub RestartTimer(timer As Timers.Timer, interval As Integer)
        If timer Is Nothing Then
            Exit Sub
        Else
            timer.Stop()
            timer.Interval = interval
            timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' With traceMessage False the text skips Trace but is still reported through progress.
    ''' </summary>
    Private Sub SendMessage(message As String, Optional traceMessage As Boolean = True)
        If traceMessage Then
            Trace.TraceInformation(message)
        End If
        RaiseStatusMessage(message)
    End Sub

    ''' <summary>
    ''' Only forwards to the progress reporter and does nothing when none was supplied.
    ''' </summary>
    Public Sub LogInfo(info As String)
        RaiseStatusMessage(info)
    End Sub

    ''' <summary>
    ''' Reports through progress only; nothing is written to _Logger.
    ''' </summary>
    Public Sub LogError(ex As Exception, Optional message As String = "")
        RaiseErrorMessage(ex, message)
    End Sub

    Private Sub RaiseStatusMessage(message As String)
        If _Progress Is Nothing Then
            Exit Sub
        Else
            _Progress.Report(ProgressArgs.InfoMessage(message))
        End If
    End Sub

    Private Sub RaiseErrorMessage([error] As Exception, Optional message As String = "")
        If _Progress Is Nothing Then
            Exit Sub
        Else
            _Progress.Report(ProgressArgs.ErrorMessage([error], message))
        End If
    End Sub


    Public Async Function SendAndWaitForInitRequestAsync() As Task(Of clsInitRequestResultArgs) Implements IInitRequest.SendAndWaitForInitRequestAsync
        ' Runs the blocking method on a pool thread. If the token is already cancelled, Task.Run
        ' returns a cancelled task, so awaiting it throws instead of returning a Cancelled result.
        Return Await Task.Run(Function() SendAndWaitForInitRequest(), _Token)
    End Function



End Class
