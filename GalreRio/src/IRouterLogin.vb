''' <summary>
''' Attempts a router connection asynchronously, cancellable, with an optional timeout value.
''' </summary>
Public Interface IRouterLogin
    Function TryConnect(Optional token As Threading.CancellationToken = Nothing, Optional timeoutInterval As Integer = Integer.MinValue) As Task(Of clsRouterLoginResultArgs)
End Interface
