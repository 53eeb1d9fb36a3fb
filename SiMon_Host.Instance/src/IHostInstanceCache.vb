' Contract for a holder that stores and exposes a single host instance.
Imports SiMon_Classes

Public Interface IHostInstanceCache

    Property HostInstance As IHostInstance
End Interface
