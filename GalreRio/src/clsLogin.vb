' Performs a user login over a websocket and blocks the caller until a matching reply arrives, a
' timeout occurs or the operation is cancelled. Each SendAndWaitForLoginRequest overload attaches
' a timer handler and a text-received handler, then sends a JSON login request tagged with a fresh
' GUID as its callback ID. It then waits on a reset event, which WebsocketReceivedHandler sets
' once a reply with that ID arrives. EvaluateResults turns the shared status flags into a result
' object. The async overloads only run the blocking overloads on the thread pool.
Imports System.Security
Imports System.Threading
Imports SiMon_Classes
Imports Newtonsoft.Json.Linq
Imports WebSockets.Common
Imports SiMon_Languages

Public Class clsLogin
    Inherits RequestHandlerBase
    Implements ILogin

    ''' <summary>
    ''' Default socket for the overloads that take no socket argument; if it is Nothing or unusable,
    ''' those overloads return SocketWasNull.
    ''' </summary>
    Private ReadOnly _Socket As IWebsocket
    ''' <summary>
    ''' Set by WebsocketReceivedHandler when the reply data holds exactly two pipes; cleared in
    ''' ResetStatusVariables along with the schema and tag.
    ''' </summary>
    Private _LoginWasSuccessful As Boolean
    Private _StartupSchema As String
    Private _UserXamlTag As String
    ''' <summary>
    ''' Socket of the current request, placed into a successful result so the caller gets the socket
    ''' the login actually ran on, which may differ from _Socket.
    ''' </summary>
    Private _RequestSocket As IWebsocket

    ''' <summary>
    ''' Passes the timeout in milliseconds (10000 by default), the message flag and the logging name
    ''' to the base class, then configures cancellation from options, which may be Nothing.
    ''' </summary>
    Public Sub New(Optional socket As IWebsocket = Nothing, Optional timeoutInterval As Integer = 10000, Optional sendMessages As Boolean = False, Optional loggingSystem As String = "SiMonLogin", Optional options As clsHostLoginOptions = Nothing)
        MyBase.New(timeoutInterval, sendMessages, loggingSystem)
        _Socket = socket
        SetCancellationToken(options)
    End Sub

    Public Function SendAndWaitForLoginRequest(username As String, password As SecureString) As clsHostLoginResultArgs Implements ILogin.SendAndWaitForLoginRequest
        Return SendAndWaitForLoginRequest(_Socket, username, password)
    End Function

    Public Function SendAndWaitForLoginRequest(username As String, password As String) As clsHostLoginResultArgs Implements ILogin.SendAndWaitForLoginRequest
        Return SendAndWaitForLoginRequest(_Socket, username, password)
    End Function

    Public Function SendAndWaitForLoginRequest(socket As IWebsocket, username As String, password As SecureString) As clsHostLoginResultArgs Implements ILogin.SendAndWaitForLoginRequest
        ' A missing or unusable socket is reported as SocketWasNull in both cases, before any
        ' handler is attached or any message is sent.
        If socket Is Nothing OrElse Not socket.ConnectionUsable Then
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.SocketWasNull)
        End If

        ' Checked before subscribing, so an already cancelled token returns Cancelled alone rather
        ' than the CouldNotLogin pair that EvaluateResults gives.
        If WasOperationCancelled() Then
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.Cancelled)
        End If

        Try
            SendMessage("Trying to login, waiting for either timeout, cancellation or connection response")
            _RequestSocket = socket
            ' Handlers are attached before the timer starts and the request is sent, so neither a
            ' fast reply nor an early timeout is missed.
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
            RestartTimer()
            ' If building or sending fails, SendLoginRequest logs the error and returns Nothing,
            ' so no incoming reply can match the callback ID.
            _CurrentCallback = SendLoginRequest(socket, username, password)
            ' Blocks until the event is set or the token is cancelled; an exception from the wait
            ' is caught and logged below, and the outcome is still read from the flags.
            _ResetEvent.Wait(_CancellationToken)
        Catch ex As Exception
            LogError(ex)
        Finally
            ' Runs on every exit from Try: stopping the timer and removing both handlers keeps a
            ' late reply or timer tick from changing this instance's flags after the result is
            ' built.
            _TimeoutTimer.Stop()
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            RemoveHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
        End Try
        Return EvaluateResults()
    End Function

    Public Function SendAndWaitForLoginRequest(socket As IWebsocket, username As String, password As String) As clsHostLoginResultArgs Implements ILogin.SendAndWaitForLoginRequest
        If socket Is Nothing OrElse Not socket.ConnectionUsable Then
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.SocketWasNull)
        End If

        If WasOperationCancelled() Then
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.Cancelled)
        End If


        Try
            SendMessage("Trying to login, waiting for either timeout, cancellation or connection response")
            _RequestSocket = socket
            AddHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            AddHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
            ' Same steps as the SecureString overload, except that the timer is restarted with the
            ' explicit timer and interval.
            RestartTimer(_TimeoutTimer, _TimeoutInterval)
            _CurrentCallback = SendLoginRequest(socket, username, password)

            _ResetEvent.Wait(_CancellationToken)
        Catch ex As Exception
            LogError(ex)
        Finally
            _TimeoutTimer.Stop()
            RemoveHandler _TimeoutTimer.Elapsed, AddressOf TimeoutTimerElapsedHandler
            RemoveHandler socket.TextReceived, AddressOf WebsocketReceivedHandler
        End Try

        Return EvaluateResults()
    End Function

    ''' <summary>
    ''' Order matters: cancellation wins over timeout, and timeout wins over a missing answer. Only
    ''' an answer that set _LoginWasSuccessful yields a success result carrying the socket, schema
    ''' and XAML tag. A received "false" falls through to the last branch.
    ''' </summary>
    Private Function EvaluateResults() As clsHostLoginResultArgs
        If WasOperationCancelled() Then
            SendMessage("Cancelled")
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotLogin, UnsuccessfulHostRequestReason.Cancelled)
        ElseIf _TimeoutHasHappened Then
            SendMessage("Timeout")
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotLogin, UnsuccessfulHostRequestReason.Timeout)
        ElseIf Not _WebsocketAnswerWasReceived Then
            SendMessage("No answer received")
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotLogin, UnsuccessfulHostRequestReason.NoPayload)
        ElseIf _LoginWasSuccessful Then
            SendMessage("Login successful")
            Return New clsHostLoginResultArgs(_RequestSocket, _StartupSchema, _UserXamlTag)
        Else
            Return New clsHostLoginResultArgs(UnsuccessfulHostRequestReason.CouldNotLogin)
        End If
    End Function

    ''' <summary>
    ''' Builds the userlogin message with the username and password under the keys username and
    ''' passwort, plus a new GUID as callback ID, and returns that GUID; returns Nothing if anything
    ''' throws.
    ''' </summary>
    Private Function SendLoginRequest(socket As IWebsocket, username As String, password As SecureString) As String
        Try
            Dim jobjekt As New JObject
            Dim callbackGuid = Guid.NewGuid.ToString
            ' The SecureString is converted to a plain string only for this payload.
            Dim d As New Dictionary(Of String, String) From {
                {"username", username},
                {"passwort", SecureStrings.ConvertToUnsecureString(password)}
                               }
            jobjekt = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(socket.GetActiveClient.WebSocketServiceID, "userlogin", "", callbackGuid, "value", d, socket.GetWSBase)
            ' Set before sending, so a reply that arrives before the send returns still matches.
            _CurrentCallback = callbackGuid
            socket.SendWebSocket(jobjekt)
            Return callbackGuid
        Catch ex As Exception
            LogError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Plain-string twin of the overload above; the password goes into the payload unchanged.
    ''' </summary>
    Private Function SendLoginRequest(socket As IWebsocket, username As String, password As String) As String
        Try
            Dim jobjekt As New JObject
            Dim callbackGuid = Guid.NewGuid.ToString
            Dim d As New Dictionary(Of String, String) From {
                {"username", username},
                {"passwort", password}
                               }
            jobjekt = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(socket.GetActiveClient.WebSocketServiceID, "userlogin", "", callbackGuid, "value", d, socket.GetWSBase)
            ' Set before sending, so a reply that arrives before the send returns still matches.
            _CurrentCallback = callbackGuid
            socket.SendWebSocket(jobjekt)
            Return callbackGuid
        Catch ex As Exception
            LogError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses each text frame as a JSON object and acts only on frames whose m value is userlogin,
    ''' compared case-insensitively, and whose c_id equals the pending callback ID.
    ''' </summary>
    Private Sub WebsocketReceivedHandler(sender As Object, e As WebSockets.Events.TextFrameEventArgs)
        ' Once cancelled, frames are ignored so the flags stay as they were when the wait ended.
        If WasOperationCancelled() Then
            Return
        End If

        Dim received = e.Text
        Dim jobjekt = DirectCast(Newtonsoft.Json.JsonConvert.DeserializeObject(received), JObject)
        Dim methode As JToken = jobjekt.GetValue("m")
        Dim callback As JToken = jobjekt.GetValue("c_id")
        Select Case methode.ToString.ToLower
            Case "userlogin"
                'Return result here
                Try
                    ' The callback check, the timeout check and the result writes all happen under
                    ' the semaphore; Finally releases it on every return path.
                    _RequestSemaphore.Wait()
                    If Not String.Equals(_CurrentCallback, callback.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        Return
                    End If
                    ' A reply arriving after a timeout is dropped, so it cannot turn a reported
                    ' timeout into a success.
                    If _TimeoutHasHappened Then
                        Return
                    End If
                    _TimeoutTimer.Stop()
                    Dim d As String = jobjekt.GetValue("d").ToString()
                    ' Counts pipes by comparing lengths with and without them; for example
                    ' "x|Admin|tagA" has length 12 and 10 without pipes, giving 2.
                    Dim anzahlPipes = d.Length - d.Replace("|", "").Length 'Try to count the number of pips to validate if username and password were correct
                    ' Exactly two pipes means success; the split then yields three parts, so part
                    ' 1 becomes the startup schema and part 2 the XAML tag. Data other than this
                    ' or "false" leaves the event unset, so the wait continues until timeout or
                    ' cancellation.
                    If anzahlPipes = 2 Then
                        _LoginWasSuccessful = True
                        _WebsocketAnswerWasReceived = True
                        Dim split = d.Split("|"c)
                        If split.Length >= 2 Then
                            _StartupSchema = split(1)
                            If split.Length > 2 Then
                                _UserXamlTag = split(2)
                            End If
                        End If
                        _ResetEvent.Set()
                        Return
                    ElseIf String.Equals("false", d, StringComparison.InvariantCultureIgnoreCase) Then
                        _LoginWasSuccessful = False
                        _WebsocketAnswerWasReceived = True
                        _ResetEvent.Set()
                        Return
                    End If
                Finally
                    _RequestSemaphore.Release()
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Clears the login-specific results in addition to the base state, so a reused instance does
    ''' not report a previous schema or tag.
    ''' </summary>
    Protected Overrides Sub ResetStatusVariables()
        MyBase.ResetStatusVariables()
        _LoginWasSuccessful = False
        _StartupSchema = Nothing
        _UserXamlTag = Nothing
    End Sub

    ''' <summary>
    ''' Each async overload runs its blocking counterpart on the thread pool; ConfigureAwait(False)
    ''' resumes without the caller's synchronization context.
    ''' </summary>
    Public Async Function SendAndWaitForLoginRequestAsync(username As String, password As SecureString) As Task(Of clsHostLoginResultArgs) Implements ILogin.SendAndWaitForLoginRequestAsync
        Return Await Task.Run(Function() SendAndWaitForLoginRequest(_Socket, username, password)).ConfigureAwait(False)
    End Function

    Public Async Function SendAndWaitForLoginRequestAsync(username As String, password As String) As Task(Of clsHostLoginResultArgs) Implements ILogin.SendAndWaitForLoginRequestAsync
        Return Await Task.Run(Function() SendAndWaitForLoginRequest(_Socket, username, password)).ConfigureAwait(False)
    End Function

    Public Async Function SendAndWaitForLoginRequestAsync(socket As IWebsocket, username As String, password As SecureString) As Task(Of clsHostLoginResultArgs) Implements ILogin.SendAndWaitForLoginRequestAsync
        Return Await Task.Run(Function() SendAndWaitForLoginRequest(socket, username, password)).ConfigureAwait(False)
    End Function

    Public Async Function SendAndWaitForLoginRequestAsync(socket As IWebsocket, username As String, password As String) As Task(Of clsHostLoginResultArgs) Implements ILogin.SendAndWaitForLoginRequestAsync
        Return Await Task.Run(Function() SendAndWaitForLoginRequest(socket, username, password)).ConfigureAwait(False)
    End Function
End Class
