' Stands in for a host login without doing any login work. Every synchronous TryLogin overload
' returns the result built by FakeResult, whatever the target is: a hostname, a socket or an IP
' address. Every TryLoginAsync overload wraps that same result in FakeResultAsync. The arguments
' are never read, so null or empty inputs cannot change the outcome or raise an error here.
Imports System.Security
Imports SiMon_Classes

Public Class clsFakeHostLogin
    Implements IHostLogin
    Public Event StatusMessage As IRequestHandler.StatusMessageEventHandler Implements IRequestHandler.StatusMessage

    Private Function FakeResult() As clsHostLoginResultArgs
        ' A new result object is built on each call, so callers never share one instance. The two
        ' reasons passed to the constructor are fixed: Cancelled first, then Unknown.
        Return New clsHostLoginResultArgs(GalreRio.UnsuccessfulHostRequestReason.Cancelled, GalreRio.UnsuccessfulHostRequestReason.Unknown)
    End Function


    ''' <summary>
    ''' The profile, password and options are ignored, and the returned task holds the same fixed
    ''' result as the synchronous overloads.
    ''' </summary>
    Public Function TryLoginAsync(profile As clsUserProfile, password As String, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return FakeResultAsync()
    End Function

    Public Function TryLoginAsync(profile As clsUserProfile, password As Security.SecureString, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return FakeResultAsync()
    End Function

    Public Function TryLoginAsync(hostname As String, isRemote As Boolean, username As String, password As SecureString, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return FakeResultAsync()
    End Function

    Public Function TryLoginAsync(hostname As String, isRemote As Boolean, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As Task(Of clsHostLoginResultArgs) Implements IHostLogin.TryLoginAsync
        Return FakeResultAsync()
    End Function

    ''' <summary>
    ''' Each overload, whether it takes a hostname, socket or IP address, returns FakeResult
    ''' directly without touching its arguments.
    ''' </summary>
    Public Function TryLogin(hostname As String, isRemote As Boolean, username As String, password As SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Public Function TryLogin(hostname As String, isRemote As Boolean, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Public Function TryLogin(socket As IWebsocket, username As String, password As SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Public Function TryLogin(socket As IWebsocket, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Public Function TryLogin(ip As Net.IPAddress, username As String, password As SecureString, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Public Function TryLogin(ip As Net.IPAddress, username As String, password As String, Optional options As clsHostLoginOptions = Nothing) As clsHostLoginResultArgs Implements IHostLogin.TryLogin
        Return FakeResult()
    End Function

    Private Async Function FakeResultAsync() As Task(Of clsHostLoginResultArgs)
        ' Awaiting an already completed task lets the method run to the end synchronously, so the
        ' task that TryLoginAsync returns is already finished.
        Await Task.CompletedTask
        Return FakeResult()
    End Function

End Class
