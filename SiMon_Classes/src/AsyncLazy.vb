''' <summary>
''' Defers running a factory until the instance is first awaited, then starts it once on the thread
''' pool; every later await reuses that same cached task.
''' </summary>
Public Class AsyncLazy(Of T)

    Private ReadOnly _Instance As Lazy(Of Task(Of T))

    Public Sub New(ByVal factory As Func(Of T))
        _Instance = New Lazy(Of Task(Of T))(Function() Task.Run(factory))
    End Sub

    Public Sub New(ByVal factory As Func(Of Task(Of T)))
        _Instance = New Lazy(Of Task(Of T))(Function() Task.Run(factory))
    End Sub

    Public Function GetAwaiter() As Runtime.CompilerServices.TaskAwaiter(Of T)
        Return _Instance.Value.GetAwaiter()
    End Function

End Class
