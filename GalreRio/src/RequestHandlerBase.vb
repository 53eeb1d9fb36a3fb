' Provides shared machinery for request handlers that start an asynchronous request and then block
' until an answer, a timeout or a cancellation arrives. A derived class such as clsRouterLogin
' calls ResetStatusVariables, optionally SetCancellationToken, wires TimeoutTimerElapsedHandler to
' the timer, restarts the timer and waits on _ResetEvent. Whichever handler first takes
' _RequestSemaphore and sets the event records the outcome in _WebsocketAnswerWasReceived or
' _TimeoutHasHappened. Status text goes to an optional progress reporter and, when enabled, to the
' StatusMessage event.
Imports SiMon_Classes
Imports SiMon_Logging
Imports System.Threading
Imports System.Timers

''' <summary>
''' A base class for request handlers since they share the most of their code
''' </summary>
Public MustInherit Class RequestHandlerBase
    Implements IRequestHandler
    Protected ReadOnly _LogWrapper As ILogger
    Protected ReadOnly _ResetEvent As ManualResetEventSlim
    Protected ReadOnly _RequestLock As New Object
    ''' <summary>
    ''' Works as a mutex between the timer's Elapsed handler, which runs on a thread-pool thread,
    ''' and the derived class's answer handler, so each outcome flag is checked and set as one step.
    ''' </summary>
    Protected ReadOnly _RequestSemaphore As New SemaphoreSlim(1, 1)
    Protected _SendMessages As Boolean
    Protected _Progress As IProgress(Of clsDateString)
    Protected _TimeoutTimer As System.Timers.Timer
    Protected _TimeoutInterval As Integer
    Protected _CanCancel As Boolean
    ''' <summary>
    ''' A default token never signals cancellation, and _CanCancel decides whether the token is
    ''' consulted at all.
    ''' </summary>
    Protected _CancellationToken As CancellationToken = Nothing
    Protected _WebsocketAnswerWasReceived As Boolean
    Protected _TimeoutHasHappened As Boolean
    Protected _CurrentCallback As String

    ''' <summary>
    ''' Resets the status variables to be ready for a new call
    ''' </summary>
    Protected Overridable Sub ResetStatusVariables()
        _WebsocketAnswerWasReceived = False
        _TimeoutHasHappened = False
        _CurrentCallback = Nothing
        _CanCancel = False
        _CancellationToken = Nothing

        ' Reset is required because ManualResetEventSlim stays signalled after Set; without it the
        ' next Wait would return at once with stale state.
        _ResetEvent.Reset()
    End Sub


    ''' <summary>
    ''' Initializes a new instance
    ''' </summary>
    Public Sub New(timeoutInterval As Integer, sendMessages As Boolean, loggingSystem As String)
        _TimeoutTimer = New System.Timers.Timer
        _ResetEvent = New ManualResetEventSlim
        _LogWrapper = New clsSimpleLogger(loggingSystem)
        _TimeoutInterval = timeoutInterval
        _SendMessages = sendMessages
    End Sub

    ''' <summary>
    ''' Sets the result when the timeout has happened
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Sub TimeoutTimerElapsedHandler(sender As Object, e As ElapsedEventArgs)
        Try
            _RequestSemaphore.Wait()

            ' If the answer already arrived, a late Elapsed event returns here, so it cannot mark
            ' a successful request as timed out.
            If _WebsocketAnswerWasReceived Then
                Return
            End If

            ' A cancelled operation is reported through WasOperationCancelled instead, so the
            ' timeout flag stays False.
            If WasOperationCancelled() Then
                Return
            End If

            _TimeoutHasHappened = True
            _ResetEvent.Set()
            _TimeoutTimer?.Stop()
        Finally
            _RequestSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    '''  Restarts the timeout timer
    ''' </summary>
    Protected Sub RestartTimer()
        If _TimeoutTimer Is Nothing Then Return

        RestartTimer(_TimeoutTimer, _TimeoutInterval)
    End Sub

    Protected Sub RestartTimer(timer As System.Timers.Timer, interval As Integer)
        If timer Is Nothing Then Return

        ' Stop followed by Start restarts the countdown from zero. For example, with 10000 ms each
        ' restart grants a full 10 seconds from that point.
        timer.Stop()
        timer.Interval = interval
        timer.Start()
    End Sub

    ''' <summary>
    ''' Sets the cancellationtoken if necessary
    ''' </summary>
    ''' <param name="options"></param>
    Protected Sub SetCancellationToken(options As clsHostLoginOptions)
        If options Is Nothing Then Return
        ' When cancellation is not allowed, _CanCancel keeps its current value, which is False
        ' after ResetStatusVariables.
        If Not options.IsCancellationAllowed Then Return
        Dim token = options.CancellationToken
        SetCancellationToken(token)
    End Sub

    Protected Sub SetCancellationToken(token As CancellationToken)
        ' Any token passed here enables the check. A default token still reports
        ' IsCancellationRequested as False, so WasOperationCancelled returns False.
        _CanCancel = True
        _CancellationToken = token
    End Sub

    Protected Function WasOperationCancelled() As Boolean
        If Not _CanCancel Then Return False

        Return _CancellationToken.IsCancellationRequested
    End Function

    Protected Sub SendMessage(message As String, Optional priority As MessagePriority = MessagePriority.Norm)
        Dim CurrentDate = Date.Now
        ' At 14:05:09.123 the event text becomes "[14:05:09.123] message". The progress reporter
        ' instead receives the bare message with the date and priority as separate values.
        Dim DateString = $"[{CurrentDate:HH:mm:ss.fff}]"
        Dim OutPut = $"{DateString} {message}"
        _Progress?.Report(New clsDateString(message, CurrentDate, priority))
        RaiseStatusMessage(OutPut)
    End Sub

    Protected Sub RaiseStatusMessage(message As String)
        ' _SendMessages gates only this event; SendMessage reports progress regardless of this
        ' flag.
        If Not _SendMessages Then
            Return
        End If

        RaiseEvent StatusMessage(Me, message)
    End Sub

    Protected Sub LogError(ex As Exception)
        _LogWrapper?.LogError(ex)
    End Sub

    Protected Sub LogInfo(info As String)
        _LogWrapper?.LogInfo(info)
    End Sub

    Public Event StatusMessage(sender As Object, message As String) Implements IRequestHandler.StatusMessage
End Class
