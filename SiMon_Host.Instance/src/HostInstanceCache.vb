''' <summary>
''' Holds one settable host instance reference so other code can share it.
''' </summary>
Public Class HostInstanceCache
    Implements IHostInstanceCache

    Public Property HostInstance As IHostInstance Implements IHostInstanceCache.HostInstance

End Class
