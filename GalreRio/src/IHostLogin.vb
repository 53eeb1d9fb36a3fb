' Declares how a program logs in to a host and gets back a clsHostLoginResultArgs, either directly
' or wrapped in a Task. The target can be given as a profile, a hostname with an isRemote flag, an
' IP address or an IWebsocket. Each of these comes with a String and a SecureString password
' overload. Every overload takes optional clsHostLoginOptions that default to Nothing.
Imports IPAddress = System.Net.IPAddress
Imports SiMon_Classes

''' <summary>
''' Inheriting IRequestHandler means callers of any login overload can also subscribe to
''' StatusMessage.
''' </summary>
Public Interface IHostLogin
    Inherits IRequestHandler

    ''' <summary>
    ''' Profile-based login exists only in the asynchronous form, while the synchronous overloads
    ''' take an IP address or an IWebsocket instead.
    ''' </summary>
    Function TryLoginAsync(ByVal profile As clsUserProfile, ByVal password As String, Optional ByVal options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs)
    Function TryLoginAsync(ByVal profile As clsUserProfile, ByVal password As Security.SecureString, Optional ByVal options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs)
    Function TryLoginAsync(ByVal hostname As String, ByVal isRemote As Boolean, ByVal username As String, ByVal password As Security.SecureString, Optional ByVal options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs)
    Function TryLoginAsync(ByVal hostname As String, ByVal isRemote As Boolean, ByVal username As String, ByVal password As String, Optional ByVal options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs)

    Function TryLogin(ByVal ip As IPAddress, ByVal username As String, ByVal password As Security.SecureString, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
    Function TryLogin(ByVal ip As IPAddress, ByVal username As String, ByVal password As String, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
    Function TryLogin(ByVal hostname As String, ByVal isRemote As Boolean, ByVal username As String, ByVal password As Security.SecureString, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
    Function TryLogin(ByVal hostname As String, ByVal isRemote As Boolean, ByVal username As String, ByVal password As String, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
    ''' <summary>
    ''' The socket overloads have no hostname or isRemote parameter, so the target comes only from
    ''' the IWebsocket.
    ''' </summary>
    Function TryLogin(ByVal socket As IWebsocket, ByVal username As String, ByVal password As Security.SecureString, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
    Function TryLogin(ByVal socket As IWebsocket, ByVal username As String, ByVal password As String, Optional ByVal options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs
End Interface
