' Sends JSON commands to a host over an injected websocket and, for several request kinds, blocks
' the caller until an answer, a deadline or cancellation ends the wait. Every message is built by
' SiMonWebSocketJObjectHelpers from the active client's service ID and the socket's base, then
' handed to the socket. Most blocking methods follow one pattern. A callback handler is stored in
' the cache under its ID, the request is sent, and a one-second timer checks the deadline and the
' token. A ManualResetEventSlim is set either by the answer handler or by the timer, and a Finally
' block unhooks everything. Subclasses only choose the init request type, while DK posts either
' update a local viewer variable or go out as a viewerpostdk message.
Imports System.ComponentModel
Imports System.Threading
Imports CommunityToolkit.Mvvm.Messaging
Imports Newtonsoft.Json.Linq
Imports SiMon_Classes
Imports SiMon_Languages


''' <summary>
''' Handles the sending of websocket requests to various Parties. Primary party is the host, secondary parties could be other viewer etc.
''' </summary>
Public MustInherit Class clsWebsocketSenderBase
    Implements IWebsocketSender

    ''' <summary>
    ''' The logger and debug flag matter only in RequestDiagramDataAndWaitForResult, which writes
    ''' log lines only when debug is True.
    ''' </summary>
    Public Sub New(cache As clsCacheBase, socket As IWebsocket, websocketMessenger As IMessenger, Optional logger As ILogger = Nothing, Optional debug As Boolean = False)
        _Logger = logger
        _Cache = cache
        _Socket = socket
        _Debug = debug
        _Messenger = websocketMessenger
    End Sub

    ''' <summary>
    ''' Supplies three things used below: CachedCallBacks, which is keyed by callback ID;
    ''' NewDKCacheDictionary, for resolving DK names; and xNetDKOnStartUp, which the reload method
    ''' watches.
    ''' </summary>
    Protected ReadOnly _Cache As clsCacheBase
    Protected ReadOnly _Logger As ILogger
    Protected ReadOnly _Debug As Boolean
    ''' <summary>
    ''' Used only by SendSaveRequestAndWaitForAnswer, which listens on it for
    ''' IncreaseImportCountMessage as its sign of an answer.
    ''' </summary>
    Protected ReadOnly _Messenger As IMessenger
    ''' <summary>
    ''' Provides the active client's service ID and the websocket base for every message, and
    ''' transmits the built JObject.
    ''' </summary>
    Protected ReadOnly _Socket As IWebsocket

    Public ReadOnly Property Socket As IWebsocket Implements IWebsocketSender.Socket
        Get
            Return _Socket
        End Get
    End Property

    ''' <summary>
    ''' Raised only by SendInitRequestAndWaitForAnswerAsync, and only after a successful init
    ''' answer.
    ''' </summary>
    Public Event InitRequestDone As EventHandler(Of clsWebsocketRequestArgs) Implements IWebsocketSender.InitRequestDone

    ''' <summary>
    ''' Lets derived classes raise the interface event, which VB otherwise allows only inside the
    ''' declaring class.
    ''' </summary>
    Protected Sub OnInitRequestDone(args As clsWebsocketRequestArgs)
        RaiseEvent InitRequestDone(Me, args)
    End Sub

    ''' <summary>
    ''' The only hook a subclass must provide: the message type that the init request sends.
    ''' </summary>
    Protected MustOverride Function GetInitRequest() As clsCacheBase.WebsocketMessageType

    ''' <summary>
    ''' Sends the init request and waits the given number of seconds for the answer
    ''' </summary>
    ''' <returns>Returns True if the request was successful, otherwise false</returns>
    Public Async Function SendInitRequestAndWaitForAnswerAsync(token As Threading.CancellationToken, Optional waitingTimeInSeconds As Integer = 100, Optional progress As IProgress(Of ProgressArgs) = Nothing) As Task(Of Boolean) Implements IWebsocketSender.SendInitRequestAndWaitForAnswerAsync

        ' The subclass decides the message type, while clsInitRequest does the sending, waiting
        ' and parsing of the answer.
        Dim reqType As clsCacheBase.WebsocketMessageType = GetInitRequest()

        ' clsInitRequest takes the wait in milliseconds, so the default of 100 s becomes 100000.
        Dim initRequest As New clsInitRequest(_Socket, reqType, token, progress, waitingTimeInSeconds * 1000)


        Trace.TraceInformation("Sending init-request and waiting {0}s for answer", waitingTimeInSeconds)

        ' Create init-request
        Dim answer As clsInitRequestResultArgs = Await initRequest.SendAndWaitForInitRequestAsync

        ' A missing answer and an unsuccessful one both return False, and the event is raised in
        ' neither case.
        If answer Is Nothing Then
            Trace.TraceInformation("Did not receive an answer")
            Return False
        Else
            If answer.WasSuccessful Then
                Trace.TraceInformation("Received successful response")
                Dim answerAsJObject As JObject = answer.AnswerItem
                Dim originalAnswerText As String = answer.AnswerText
                ' The arguments carry both the parsed answer and its raw text, so handlers can use
                ' either form.
                Dim args As clsWebsocketRequestArgs = clsWebsocketRequestArgs.GenerateRequestArgs(_Cache,
                                                                                                  _Socket,
                                                                                                  answerAsJObject,
                                                                                                  originalAnswerText,
                                                                                                  Nothing)

                ' Handlers run synchronously here, before the awaiting caller sees True.
                OnInitRequestDone(args)
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Public Sub SendWebsocketRequest(request As clsCacheBase.WebsocketMessageType, Optional value As String = "", Optional callBackID As String = "", Optional nameForValue As String = "value", Optional paramKeyValues As Dictionary(Of String, String) = Nothing) Implements IWebsocketSender.SendWebsocketRequest
        ' The enum's description is the command text sent on the wire, and a type without one is
        ' dropped silently.
        Dim Command As String = request.GetEnumDescription
        If String.IsNullOrWhiteSpace(Command) Then
            Return
        End If

        SendWebsocketRequest(Command, value, callBackID, nameForValue, paramKeyValues)

    End Sub

    ''' <summary>
    ''' The last helper flag is True only for postdk or realtimedk, compared case-insensitively
    ''' through ToLower. The returned callback ID is just the argument given back, so it is empty
    ''' when the caller passed none.
    ''' </summary>
    Public Function SendWebsocketRequest(method As String, Optional value As String = "", Optional callbackid As String = "", Optional nameforvalue As String = "value", Optional paramKeyValues As Dictionary(Of String, String) = Nothing) As String Implements IWebsocketSender.SendWebsocketRequest
        Dim Request As JObject = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(_Socket.GetActiveClient.WebSocketServiceID,
                                                                                               method,
                                                                                               value,
                                                                                               callbackid,
                                                                                               nameforvalue,
                                                                                               paramKeyValues,
                                                                                               _Socket.GetWSBase,
                                                                                               False,
                                                                                               (method.ToLower = "postdk" OrElse method.ToLower = "realtimedk"))

        ' Fire-and-forget: nothing here waits for or checks a reply.
        _Socket.SendWebSocket(Request)
        Return callbackid
    End Function


    ''' <summary>
    ''' Send a save request to the specified destination and wait the given period for a failure event
    ''' </summary>
    ''' <returns>Returns True if the save was successful, otherwise false</returns>
    Public Function SendSaveRequestAndWaitForAnswer(messageType As clsCacheBase.WebsocketMessageType, data As String, token As CancellationToken, Optional waitingInerval As Integer = 10, Optional progress As IProgress(Of String) = Nothing, Optional valueIdentifier As String = "value") As Boolean Implements IWebsocketSender.SendSaveRequestAndWaitForAnswer
        ' The handler is kept in CachedCallBacks for the duration of the wait and removed in
        ' Finally. The save message itself carries an empty callback ID, and completion is
        ' detected through the messenger.
        Dim waitHandler As New clsCallBackHandler
        Dim CallBackID As String = waitHandler.CallBackID

        _Cache.CachedCallBacks.TryAdd(CallBackID, waitHandler)

        ' The handler or the timer sets this event. Setting it is the only way the blocking Wait
        ' below returns normally.
        Dim resetevent As New Threading.ManualResetEventSlim
        Dim answered As Boolean = False
        Dim interruped As Boolean = False

        ' Ticks every 1000 ms, so a timeout is noticed at the first tick at or after EndTime, up
        ' to about a second late.
        Dim timer As Timers.Timer = New Timers.Timer(1000)

        ' A value of zero or less means no deadline: Date.MaxValue is never reached, so only an
        ' answer or cancellation ends the wait. A value of 10 gives now plus 10 s.
        Dim EndTime As Date = If(waitingInerval > 0, Date.Now.AddSeconds(waitingInerval), Date.MaxValue)

        ' Serves as the recipient token for the messenger, so Unregister in Finally removes
        ' exactly this registration.
        Dim ObjectToLock As New Object

        ' Any IncreaseImportCountMessage counts as the answer. It is ignored after a timeout. When
        ' the token is already cancelled it only reports, leaving answered False and the event
        ' unset, so Wait(token) ends through cancellation instead.
        Dim ImportCountMessageReceived As MessageHandler(Of Object, IncreaseImportCountMessage) = Sub(sender As Object, args As IncreaseImportCountMessage)
                                                                                                     If interruped Then
                                                                                                         Return
                                                                                                     Else
                                                                                                         If token.IsCancellationRequested Then
                                                                                                             progress?.Report("Received answer, but operation was cancelled")
                                                                                                         Else
                                                                                                             progress?.Report("Received answer")
                                                                                                             answered = True
                                                                                                             Try

                                                                                                             Finally
                                                                                                                 resetevent.Set()
                                                                                                             End Try
                                                                                                         End If
                                                                                                     End If
                                                                                                 End Sub

        ' The timer handler does nothing once an answer arrived. It ends the wait on cancellation
        ' or at the deadline, and only the deadline path marks the wait as interrupted, which
        ' makes later answers be ignored.
        Dim TimeElapsed As Timers.ElapsedEventHandler = Sub(sender As Object, e As Timers.ElapsedEventArgs)
                                                            If answered Then
                                                                Return
                                                            Else
                                                                If token.IsCancellationRequested Then
                                                                    progress?.Report("Operation has been cancelled")
                                                                    resetevent.Set()
                                                                    Return
                                                                ElseIf e.SignalTime >= EndTime Then
                                                                    interruped = True
                                                                    progress?.Report("Operation timed out")
                                                                    resetevent.Set()
                                                                Else

                                                                End If
                                                            End If


                                                        End Sub

        Try


            AddHandler timer.Elapsed, TimeElapsed

            ' The handler is registered before the message is sent, so an answer that arrives
            ' immediately is not missed.
            IMessengerExtensions.Register(Of IncreaseImportCountMessage)(_Messenger, ObjectToLock, ImportCountMessageReceived)

            Dim MessageString As String = messageType.GetEnumDescription
            ' No callback ID and no parameters are sent, and the data goes under the name given by
            ' valueIdentifier, "value" by default.
            Dim Message As JObject = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(_Socket.GetActiveClient.WebSocketServiceID,
                                                                                                   MessageString,
                                                                                                   data,
                                                                                                   "",
                                                                                                   valueIdentifier,
                                                                                                   Nothing,
                                                                                                   _Socket.GetWSBase,
                                                                                                   False,
                                                                                                   False)

            _Socket.SendWebSocket(Message)

            ' EndTime was fixed before sending, so the send time counts toward the wait.
            timer.Start()

            ' Passing the token makes Wait throw OperationCanceledException on cancellation, which
            ' is caught below, so the method returns False instead of throwing.
            resetevent.Wait(token)

            ' Reached when the event was set by neither an answer nor the timeout, which is the
            ' timer's cancellation branch.
            If Not interruped AndAlso Not answered Then
                progress?.Report("Operation has been cancelled")
            End If


        Catch ex As OperationCanceledException
            progress?.Report("Operation has been cancelled")
        Catch ex As Exception
            ' Other failures, such as an error while building or sending, are reported as text
            ' rather than rethrown, and the result stays False.
            progress?.Report(ex.Message)
        Finally
            ' Cleanup runs on every exit path: stop the timer, detach its handler, leave the
            ' messenger and drop the cache entry.
            timer.Stop()

            RemoveHandler timer.Elapsed, TimeElapsed
            IMessengerExtensions.Unregister(Of IncreaseImportCountMessage)(_Messenger, ObjectToLock)
            _Cache.CachedCallBacks.TryRemove(CallBackID, Nothing)


        End Try

        ' True only when an answer message arrived before the timeout with the token not
        ' cancelled.
        Return answered

    End Function


    ''' <summary>
    ''' Blank credentials return False without any network traffic. The wait in seconds is converted
    ''' to milliseconds for clsLogin, so the default of 10 becomes 10000.
    ''' </summary>
    Public Function CheckLoginDataAndWaitForAnswer(username As String, password As String, token As CancellationToken, Optional waitingInterval As Integer = 10) As Boolean Implements IWebsocketSender.CheckLoginDataAndWaitForAnswer
        If String.IsNullOrWhiteSpace(username) Then Return False
        If String.IsNullOrWhiteSpace(password) Then Return False

        Dim loginRequest As ILogin = New clsLogin(_Socket, waitingInterval * 1000, False, "ViewerLogin", Nothing)
        Dim ret As clsHostLoginResultArgs = loginRequest.SendAndWaitForLoginRequest(username, password)
        Return ret.WasSuccessful
    End Function


    ''' <summary>
    ''' A null or empty list returns False at once and sends nothing.
    ''' </summary>
    Public Function RequestImageBinariesAndWaitForAnswer(images As List(Of clsBilder), token As Threading.CancellationToken, Optional waitingInterval As Integer = 120, Optional progress As IProgress(Of String) = Nothing) As Boolean Implements IWebsocketSender.RequestImageBinariesAndWaitForAnswer
        If images Is Nothing OrElse images.Count = 0 Then
            Return False
        End If


        ' The handler is stored under its ID, and the same ID is sent as the request's callback
        ' ID. The wait ends when the handler raises PropertyChanged for ReturnValue.
        Dim waitHandler As New clsCallBackHandler
        Dim CallBackID As String = waitHandler.CallBackID

        _Cache.CachedCallBacks.TryAdd(CallBackID, waitHandler)

        Dim resetevent As New Threading.ManualResetEventSlim
        Dim succes As Boolean = False
        Dim interruped As Boolean = False

        Dim timer As Timers.Timer = New Timers.Timer(1000)

        ' There is no special case for zero or less here, unlike the save method. A value of 0
        ' puts the deadline at now, so the wait times out at the first tick, after about 1 s.
        Dim EndTime As Date = Date.Now.AddSeconds(waitingInterval)

        Dim ObjectToLock As New Object

        ' A null PropertyName makes the comparison Nothing rather than False, so the handler does
        ' not return early and treats the change as the answer.
        Dim CallBackAnswereReceived As PropertyChangedEventHandler = Sub(sender As Object, args As PropertyChangedEventArgs)
                                                                         If interruped Then
                                                                             Return
                                                                         Else
                                                                             If args.PropertyName?.Equals("ReturnValue") = False Then
                                                                                 Return
                                                                             End If

                                                                             If token.IsCancellationRequested Then
                                                                                 progress?.Report("Received answer, but operation was cancelled")
                                                                                 resetevent.Set()
                                                                             Else
                                                                                 progress?.Report("Received answer")
                                                                                 ' Success is set before the payload is examined. A
                                                                                 ' ReturnValue that is not a List(Of clsBilder) still
                                                                                 ' returns True, with no binaries copied.
                                                                                 succes = True
                                                                                 Try

                                                                                     Dim received = waitHandler.ReturnValue
                                                                                     If TypeOf received Is List(Of clsBilder) Then
                                                                                         Dim binaries As List(Of clsBilder) = received
                                                                                         For Each item In binaries

                                                                                             ' Binaries are copied into the caller's own
                                                                                             ' clsBilder objects, matched by ID. Returned items
                                                                                             ' with unknown IDs are skipped, and for duplicate
                                                                                             ' IDs Find updates only the first match.
                                                                                             Dim OriginalBild As clsBilder = images.Find(Function(x) x.ID = item.ID)

                                                                                             If OriginalBild Is Nothing Then
                                                                                                 Continue For
                                                                                             Else
                                                                                                 OriginalBild.Binary = item.Binary
                                                                                             End If
                                                                                         Next
                                                                                     End If
                                                                                 Finally
                                                                                     resetevent.Set()
                                                                                 End Try
                                                                             End If
                                                                         End If

                                                                     End Sub


        Dim TimeElapsed As Timers.ElapsedEventHandler = Sub(sender As Object, e As Timers.ElapsedEventArgs)
                                                            If succes Then
                                                                Return
                                                            Else
                                                                If token.IsCancellationRequested Then
                                                                    progress?.Report("Operation has been cancelled")
                                                                    resetevent.Set()
                                                                    Return
                                                                ElseIf e.SignalTime >= EndTime Then
                                                                    interruped = True
                                                                    progress?.Report("Operation timed out")
                                                                    resetevent.Set()
                                                                Else

                                                                End If
                                                            End If


                                                        End Sub

        Try


            AddHandler timer.Elapsed, TimeElapsed


            AddHandler waitHandler.PropertyChanged, CallBackAnswereReceived


            ' Image IDs are sent pipe-joined, for example IDs 4, 7 and 9 become "4|7|9".
            Dim imagedks As String = String.Join("|", images.Select(Function(x) x.ID))

            SendWebsocketRequest(clsCacheBase.WebsocketMessageType.viewerrequestimagebinaries, imagedks, CallBackID, nameForValue:="value")

            timer.Start()

            ' There is no Catch in this method, so cancellation surfaces to the caller as
            ' OperationCanceledException after Finally has cleaned up.
            resetevent.Wait(token)

            If Not interruped AndAlso Not succes Then
                progress?.Report("Operation has been cancelled")
            End If


        Finally
            timer.Stop()

            RemoveHandler timer.Elapsed, TimeElapsed
            RemoveHandler waitHandler.PropertyChanged, CallBackAnswereReceived
            _Cache.CachedCallBacks.TryRemove(CallBackID, Nothing)


        End Try

        ' True means an answer arrived before the timeout. It does not mean every image received a
        ' binary.
        Return succes
    End Function

    ''' <summary>
    ''' Sends viewerrequestdkscomp with no value and reports whether an answer arrived. The answer's
    ''' content is not read here.
    ''' </summary>
    Public Function RequestDKsAndWaitForAnswer(token As Threading.CancellationToken, Optional waitingInterval As Integer = 120, Optional progress As IProgress(Of String) = Nothing) As Boolean Implements IWebsocketSender.RequestDKsAndWaitForAnswer
        Dim waitHandler As New clsCallBackHandler
        Dim CallBackID As String = waitHandler.CallBackID

        _Cache.CachedCallBacks.TryAdd(CallBackID, waitHandler)

        Dim resetevent As New Threading.ManualResetEventSlim
        Dim succes As Boolean = False
        Dim interruped As Boolean = False

        Dim timer As Timers.Timer = New Timers.Timer(1000)

        Dim EndTime As Date = Date.Now.AddSeconds(waitingInterval)

        Dim ObjectToLock As New Object

        Dim CallBackAnswereReceived As PropertyChangedEventHandler = Sub(sender As Object, args As PropertyChangedEventArgs)
                                                                         If interruped Then
                                                                             Return
                                                                         Else
                                                                             If args.PropertyName?.Equals("ReturnValue") = False Then
                                                                                 Return
                                                                             End If

                                                                             If token.IsCancellationRequested Then
                                                                                 resetevent.Set()
                                                                             Else
                                                                                 succes = True
                                                                                 resetevent.Set()

                                                                             End If
                                                                         End If

                                                                     End Sub

        Dim TimeElapsed As Timers.ElapsedEventHandler = Sub(sender As Object, e As Timers.ElapsedEventArgs)
                                                            If succes Then
                                                                Return
                                                            Else
                                                                If token.IsCancellationRequested Then
                                                                    resetevent.Set()
                                                                    Return
                                                                ElseIf e.SignalTime >= EndTime Then
                                                                    interruped = True
                                                                    resetevent.Set()
                                                                Else

                                                                End If
                                                            End If


                                                        End Sub

        Try


            AddHandler timer.Elapsed, TimeElapsed


            AddHandler waitHandler.PropertyChanged, CallBackAnswereReceived

            ' The value is Nothing, so only the command and callback ID carry meaning.
            SendWebsocketRequest(clsCacheBase.WebsocketMessageType.viewerrequestdkscomp, Nothing, CallBackID, nameForValue:="value")


            timer.Start()

            ' As in the image request, cancellation is thrown to the caller after cleanup.
            resetevent.Wait(token)

            If Not interruped AndAlso Not succes Then
            End If


        Finally
            timer.Stop()

            RemoveHandler timer.Elapsed, TimeElapsed
            RemoveHandler waitHandler.PropertyChanged, CallBackAnswereReceived
            _Cache.CachedCallBacks.TryRemove(CallBackID, Nothing)


        End Try

        Return succes
    End Function


    ''' <summary>
    ''' Resets the startup DK, asks the host to reload its configuration, and treats the DK becoming
    ''' 1 as the sign that the reload has finished.
    ''' </summary>
    Public Function SendReloadHostRequestAndWaitUntilFinished(token As Threading.CancellationToken, Optional waitingInterval As Integer = 30, Optional progress As IProgress(Of String) = Nothing) As Boolean

        ' Without the startup DK there is nothing to watch, so the request is never sent.
        Dim serverOnStartUPDK As clsDataKonfig = _Cache.xNetDKOnStartUp

        If serverOnStartUPDK Is Nothing Then
            progress?.Report("Reload: OnStartUp-dk was null")
            Return False
        End If

        Dim resetevent As New Threading.ManualResetEventSlim
        Dim succes As Boolean = False
        Dim interruped As Boolean = False

        Dim timer As Timers.Timer = New Timers.Timer(1000)

        Dim EndTime As Date = If(waitingInterval > 0, Date.Now.AddSeconds(waitingInterval), Date.MaxValue)

        Dim ObjectToLock As New Object

        ' Every value change is reported with its property name. The first change after the reset
        ' ends the wait, but it counts as success only if the DK then reads 1.
        Dim OnStartUpChanged As PropertyChangedEventHandler = Sub(sender As Object, args As PropertyChangedEventArgs)
                                                                  progress?.Report($"@OnStartUp-DK value change, property name: {args.PropertyName}")
                                                                  If succes Then
                                                                      Return
                                                                  End If

                                                                  If token.IsCancellationRequested Then
                                                                      progress?.Report("Reload: Received answer, but operation was cancelled")
                                                                      resetevent.Set()
                                                                  Else
                                                                      ' Any other value, such as 0 or 2, still ends the
                                                                      ' wait below, with the result False.
                                                                      If serverOnStartUPDK.lastvalueint(True, 1) = 1 Then
                                                                          progress?.Report("Reload: Received answer")

                                                                          succes = True
                                                                      End If

                                                                      resetevent.Set()
                                                                  End If

                                                              End Sub

        ' On cancellation the timer only reports and does not set the event. The wait is ended by
        ' Wait(token) throwing, and the inner Try below catches that.
        Dim TimeElapsed As Timers.ElapsedEventHandler = Sub(sender As Object, e As Timers.ElapsedEventArgs)
                                                            If succes Then
                                                                Return
                                                            Else
                                                                If token.IsCancellationRequested Then
                                                                    progress?.Report("Reload: Operation has been cancelled")
                                                                    Return
                                                                ElseIf e.SignalTime >= EndTime Then
                                                                    ' Reaching the deadline marks the wait as
                                                                    ' interrupted, so a reload that times out returns
                                                                    ' False, as do a changed value other than 1 and
                                                                    ' cancellation.
                                                                    interruped = True
                                                                    progress?.Report("Reload: Operation timed out")
                                                                    resetevent.Set()
                                                                Else

                                                                End If
                                                            End If


                                                        End Sub

        Try

            ' The reset happens before the handler is attached, so the reset's own change cannot
            ' end the wait. Any later reading of 1 must come after this request.
            serverOnStartUPDK.LastValue = 0.ToString

            AddHandler timer.Elapsed, TimeElapsed


            AddHandler serverOnStartUPDK.ValueChanged, OnStartUpChanged

            ' Sends configreloadhost with an empty value and no callback ID, so no cache entry is
            ' needed.
            Dim Message As JObject = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(_Socket.GetActiveClient.WebSocketServiceID,
                                                                                                   clsCacheBase.WebsocketMessageType.configreloadhost.GetEnumDescription,
                                                                                                   "",
                                                                                                   "",
                                                                                                   "value",
                                                                                                   Nothing,
                                                                                                   _Socket.GetWSBase,
                                                                                                   False,
                                                                                                   False)

            _Socket.SendWebSocket(Message)

            timer.Start()

            ' Every exception from the wait is swallowed here, cancellation included, so the
            ' method goes on to report and return False instead of throwing.
            Try
                resetevent.Wait(token)
            Catch ex As Exception

            End Try


            ' Also reached on timeout.
            If Not interruped AndAlso Not succes Then
                progress?.Report("Reload: Operation has been cancelled")
            End If


        Finally
            timer.Stop()

            RemoveHandler timer.Elapsed, TimeElapsed

            ' No callback was stored for this request, so only the timer and the DK handler need
            ' detaching.
            RemoveHandler serverOnStartUPDK.ValueChanged, OnStartUpChanged


        End Try

        Return succes
    End Function


    ''' <summary>
    ''' Double values are formatted with ToWebsocketString and then take the string overload's path.
    ''' </summary>
    Public Sub PostDKToWebsocket(datakonfigSname As String, value As Double, Optional timestamp As String = "") Implements IWebsocketSender.PostDKToWebsocket
        Dim valueAsString As String = value.ToWebsocketString
        PostDKToWebsocket(datakonfigSname, valueAsString, timestamp)
    End Sub

    Public Sub PostDKToWebsocket(dk As clsDataKonfig, value As Double, Optional timestamp As String = "") Implements IWebsocketSender.PostDKToWebsocket
        Dim valueAsString As String = value.ToWebsocketString
        PostDKToWebsocket(dk, valueAsString, timestamp)
    End Sub


    ''' <summary>
    ''' A name found in NewDKCacheDictionary goes through the DK overload, which may keep the value
    ''' local. An unknown name is sent straight to the server as a viewerpostdk.
    ''' </summary>
    Public Sub PostDKToWebsocket(datakonfigSname As String, value As String, Optional timestamp As String = "") Implements IWebsocketSender.PostDKToWebsocket

        Dim dk As clsDataKonfig = Nothing
        If _Cache.NewDKCacheDictionary.TryGetValue(datakonfigSname, dk) Then
            PostDKToWebsocket(dk, value, timestamp)
            Return
        End If


        HandleDKSendWebsocket(datakonfigSname, value, timestamp)
    End Sub
    ''' <summary>
    ''' Posts a datakonfig to the remote server
    ''' </summary>
    Public Sub PostDKToWebsocket(dk As clsDataKonfig, value As String, Optional timestamp As String = "") Implements IWebsocketSender.PostDKToWebsocket

        ' A null DK is ignored without reporting anything.
        If dk Is Nothing Then
            Return
        End If

        ' Viewer variables never leave the client: the value and timestamp are written into the DK
        ' itself. All other DKs are posted by their sName.
        If dk.ViewerVariable Then
            HandleDKViewerVariable(dk, value, timestamp)
        Else
            HandleDKSendWebsocket(dk.sName, value, timestamp)
        End If


    End Sub


    ''' <summary>
    ''' Builds the payload "name|value", or "name|value|time" when the timestamp parses as a Date,
    ''' with the time reformatted by ToWebsocketString. For example, name Temp and value 5 become
    ''' "Temp|5".
    ''' </summary>
    Private Sub HandleDKSendWebsocket(dksname As String, value As String, Optional timestamp As String = "")
        Dim methodvaluepair As String = $"{dksname}|{value}"
        Dim usedTimeStamp As Date = Nothing

        ' A blank or unparseable timestamp is simply left out of the payload rather than being
        ' replaced.
        If String.IsNullOrWhiteSpace(timestamp) OrElse Date.TryParse(timestamp, usedTimeStamp) = False Then
            'Nothing to do

        Else
            Dim valueAsString As String = usedTimeStamp.ToWebsocketString
            methodvaluepair = $"{methodvaluepair}|{valueAsString}"
        End If

        ' The payload goes under the field name "d", and no callback ID is attached, so no answer
        ' is awaited.
        SendWebsocketRequest(clsCacheBase.WebsocketMessageType.viewerpostdk, methodvaluepair, nameForValue:="d")


        Trace.TraceInformation($"Sending {clsCacheBase.WebsocketMessageType.viewerpostdk}: {methodvaluepair}")
    End Sub

    ''' <summary>
    ''' Unlike the send path, a blank or unparseable timestamp is replaced by the current time here.
    ''' </summary>
    Private Sub HandleDKViewerVariable(dk As clsDataKonfig, value As String, Optional timestamp As String = "")
        Dim usedTimeStamp As Date = Nothing

        If String.IsNullOrWhiteSpace(timestamp) OrElse Date.TryParse(timestamp, usedTimeStamp) = False Then
            usedTimeStamp = Date.Now

        End If

        ' The timestamp is written first, so by the time LastValue changes the matching update
        ' time is already in place.
        dk.lastvalueupdate(False, 1) = usedTimeStamp
        dk.LastValue = value

    End Sub


    ''' <summary>
    ''' Requests values for a specific series from the server. Returns a list of all returned values during the designated wait time.
    ''' </summary>
    Public Function RequestDiagramDataAndWaitForResult(seriesDK As String, usedVonDate As Date, usedBisDate As Date, token As Threading.CancellationToken, Optional waitingInterval As Double = 60) As List(Of clsValueDate) Implements IWebsocketSender.RequestDiagramDataAndWaitForResult

        ' This list is returned to the caller. It stays empty on timeout, on cancellation, on an
        ' empty answer, or when the answer is not a queue of clsValueDate.
        Dim ReturnValue As New List(Of clsValueDate)

        Dim ValuesFromRequest As New Concurrent.ConcurrentQueue(Of clsValueDate)

        ' The series name and date range are stored on the handler, and the series name later
        ' serves as the key checked in the answer handler.
        Dim waitHandler As New clsCallBackHandler With {
            .Info = seriesDK,
            .UsedVonDate = usedVonDate,
            .UsedBisDate = usedBisDate
        }
        Dim CallBackID As String = waitHandler.CallBackID


        _Cache.CachedCallBacks.TryAdd(waitHandler.CallBackID, waitHandler)

        Dim resetevent As New Threading.ManualResetEventSlim
        Dim AnswerWasReceived As Boolean = False
        Dim ExitedCauseOfTimeOut As Boolean = False

        Dim EndTime As Date = Date.Now.AddSeconds(waitingInterval)
        ' Because the Finally block always sets the event, any PropertyChanged ends the wait, not
        ' only ReturnValue. A change for another property ends it with an empty result. Events
        ' arriving after a timeout are ignored.
        Dim AnswerReceived As PropertyChangedEventHandler = Sub(sender As Object, e As PropertyChangedEventArgs)
                                                                If ExitedCauseOfTimeOut Then
                                                                    Return
                                                                End If

                                                                Try
                                                                    If e.PropertyName.Equals("ReturnValue") Then

                                                                        ' On ReturnValue the handler unhooks itself and
                                                                        ' drops the cache entry at once, so a second answer
                                                                        ' for this ID is not processed.
                                                                        AnswerWasReceived = True
                                                                        RemoveHandler waitHandler.PropertyChanged, AnswerReceived
                                                                        Dim holder As clsCallBackHandler = Nothing
                                                                        _Cache.CachedCallBacks.TryRemove(CallBackID, holder)

                                                                        ' This is the series name given at creation, so a
                                                                        ' blank series name yields an empty result.
                                                                        Dim key As String = waitHandler.Info

                                                                        If String.IsNullOrWhiteSpace(key) Then
                                                                            Return
                                                                        End If

                                                                        Dim receivedInfo As String = Resources.received_answer_for_request
                                                                        Dim receivedInfoString As String = String.Format(receivedInfo, seriesDK, waitHandler.CallBackID)

                                                                        If _Debug Then
                                                                            _Logger.LogInfo(receivedInfoString)
                                                                        End If

                                                                        Dim ReceivedValue = waitHandler.ReturnValue

                                                                        ' Only a ConcurrentQueue(Of clsValueDate) is
                                                                        ' accepted. Any other payload type ends the wait
                                                                        ' with an empty list.
                                                                        If ReceivedValue Is Nothing OrElse TryCast(ReceivedValue, Concurrent.ConcurrentQueue(Of clsValueDate)) Is Nothing Then
                                                                            Return
                                                                        End If

                                                                        Dim ReceivedLog As Concurrent.ConcurrentQueue(Of clsValueDate) = waitHandler.ReturnValue

                                                                        If ReceivedLog Is Nothing OrElse ReceivedLog.IsEmpty Then
                                                                            Dim emptyInfo As String = Resources.answer_for_request_of_dk
                                                                            Dim emptyInfoString As String = String.Format(emptyInfo, seriesDK)
                                                                            If _Debug Then
                                                                                _Logger.LogInfo(emptyInfoString)
                                                                            End If
                                                                            Return

                                                                        End If


                                                                        ' Enumerating the queue copies its items in FIFO
                                                                        ' order into the returned list.
                                                                        ReturnValue.AddRange(ReceivedLog)
                                                                    Else
                                                                        Return
                                                                    End If
                                                                Finally
                                                                    resetevent.Set()
                                                                End Try
                                                            End Sub


        ' The wait below uses no token, so cancellation is noticed only at a timer tick, up to
        ' about a second later. Unlike the other methods, it then returns rather than throwing.
        Dim TimeElapsed As Timers.ElapsedEventHandler = Sub(sender As Object, e As Timers.ElapsedEventArgs)
                                                            If AnswerWasReceived Then
                                                                Return

                                                            ElseIf token.IsCancellationRequested Then
                                                                resetevent.Set()

                                                            ElseIf e.SignalTime >= EndTime Then
                                                                ExitedCauseOfTimeOut = True
                                                                resetevent.Set()
                                                            Else

                                                            End If

                                                        End Sub

        ' The timer is created here but started only after the request is sent, so the first
        ' deadline check happens about one second after sending.
        Dim timer As Timers.Timer = New Timers.Timer(1000)

        Try

            AddHandler timer.Elapsed, TimeElapsed
            AddHandler waitHandler.PropertyChanged, AnswerReceived


            Dim Vondate As String = usedVonDate.ToWebsocketString
            Dim BisDate As String = usedBisDate.ToWebsocketString

            ' Payload format: "series|from|to", with both dates formatted by ToWebsocketString.
            Dim MethodValuePair As String = $"{seriesDK}|{Vondate}|{BisDate}"

            Dim info As String = Resources.request_value_for_datakonfig
            Dim infoString As String = String.Format(info, seriesDK, MethodValuePair)

            If _Debug Then
                _Logger.LogInfo(infoString)
            End If

            ' The handler's callback ID is sent with the request, so the answer can be matched to
            ' this wait.
            SendWebsocketRequest(clsCacheBase.WebsocketMessageType.viewerrequestdiagrammcomp, MethodValuePair, waitHandler.CallBackID)

            timer.Start()
            'Wait for the completion of the request
            resetevent.Wait()


            ' A timeout is logged only in debug mode. Either way the caller receives an empty
            ' list.
            If ExitedCauseOfTimeOut AndAlso _Debug Then
                Dim info2 As String = Resources.request_value_for_datakonfig_timed_out
                Dim infoString2 As String = String.Format(info2, seriesDK, MethodValuePair)

                _Logger.LogInfo(infoString2)


            End If


        Finally
            timer.Stop()

            RemoveHandler timer.Elapsed, TimeElapsed
            RemoveHandler waitHandler.PropertyChanged, AnswerReceived


            ' Needed for the timeout and cancellation paths. After a successful answer the entry
            ' is already gone, and TryRemove then just returns False.
            _Cache.CachedCallBacks.TryRemove(CallBackID, Nothing)

        End Try

        ' Holds the values that had been added when the wait ended. Because the answer handler may
        ' still be running when a timeout fires, the list is not guaranteed to be complete.
        Return ReturnValue

    End Function


End Class
