' Defines the contract for a host: read-only status, database and startup settings, data cache and
' websocket helpers, plus lifecycle calls and two events. Callers start it with StartHostThread,
' send commands with SendHostCommand, and await StopHostAndWaitForFinish to stop it, while
' StatusChanged and HostLog report progress.
Imports SiMon_Classes

Public Interface IHostInstance

    ReadOnly Property Status As SiMon_Classes.HostInstanceStatus

    ReadOnly Property DatabaseSettings As clsIniOutput
    ReadOnly Property DataCache As clsCacheBase

    ReadOnly Property HostStartupSettings As HostStartupSettings

    ReadOnly Property HostWebcache As GalreRio.IHostWebsocketCache
    ReadOnly Property ServiceWebCache As IModuleWebsocketCache

    ReadOnly Property HostWebsocketSender As GalreRio.IHostWebsocketSender
    ReadOnly Property HostToClientRequestManager As GalreRio.IHostToClientRequestManager

    Event StatusChanged As EventHandler(Of HostStatusChangedEventArgs)
    Event HostLog As EventHandler(Of SiMon_Classes.HostLoggingItem)

    ''' <summary>
    ''' This will start the host instance and will start all of its services including the web servers.
    ''' </summary>
    Sub StartHostThread()
    Function StopHostAndWaitForFinish() As Task

    Function SendHostCommand(command As HostCommandType, Optional payload As Object = Nothing) As Task
End Interface

''' <summary>
''' Commands for SendHostCommand; Unknown is first, so it is the enum's default zero value.
''' </summary>
Public Enum HostCommandType
    Unknown
    Shutdown
    Reload
    TriggerDK
End Enum
