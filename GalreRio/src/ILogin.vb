''' <summary>
''' Sends a login request and waits for the reply, yielding clsHostLoginResultArgs either directly
''' or as a Task. Each pair of overloads takes a String or a SecureString password, and each pair is
''' repeated with a leading IWebsocket to name the socket. Inheriting IRequestHandler adds the
''' StatusMessage event. Unlike IHostLogin, these overloads have no options, hostname or profile
''' parameters.
''' </summary>
Public Interface ILogin
    Inherits IRequestHandler

    Function SendAndWaitForLoginRequest(ByVal username As String, ByVal password As Security.SecureString) As clsHostLoginResultArgs
    Function SendAndWaitForLoginRequest(ByVal username As String, ByVal password As String) As clsHostLoginResultArgs
    Function SendAndWaitForLoginRequest(ByVal socket As IWebsocket, ByVal username As String, ByVal password As Security.SecureString) As clsHostLoginResultArgs
    Function SendAndWaitForLoginRequest(ByVal socket As IWebsocket, ByVal username As String, ByVal password As String) As clsHostLoginResultArgs

    Function SendAndWaitForLoginRequestAsync(ByVal username As String, ByVal password As Security.SecureString) As Task(Of clsHostLoginResultArgs)
    Function SendAndWaitForLoginRequestAsync(ByVal username As String, ByVal password As String) As Task(Of clsHostLoginResultArgs)
    Function SendAndWaitForLoginRequestAsync(ByVal socket As IWebsocket, ByVal username As String, ByVal password As Security.SecureString) As Task(Of clsHostLoginResultArgs)
    Function SendAndWaitForLoginRequestAsync(ByVal socket As IWebsocket, ByVal username As String, ByVal password As String) As Task(Of clsHostLoginResultArgs)
End Interface
