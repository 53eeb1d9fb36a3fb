' Tracks connected module websockets together with the ModuleConnectionData for each, letting
' callers add, look up, remove and print them by socket, Guid id or module name. The Try methods
' report success as a Boolean and hand their results back through ByRef arguments.
Imports SiMon_Classes
Imports WebSockets.Common

Public Interface IModuleWebsocketCache

    ReadOnly Property ModuleConnections As List(Of ModuleConnectionData)

    Sub AddOrUpdateModuleConnection(websocket As WebSocketBase, data As ModuleConnectionData)
    Sub ClearModuleConnections()
    Sub RemoveModuleConnection(websocket As WebSocketBase)
    Function IsModuleConnection(websocket As WebSocketBase) As Boolean
    Function IsModuleConnection(id As Guid) As Boolean
    Function ModuleNameIsRegistered(moduleName As String) As Boolean
    Function TryGetConnectionData(websocket As WebSocketBase, ByRef data As ModuleConnectionData) As Boolean
    Function TryGetModule(id As Guid, ByRef websocket As WebSocketBase, ByRef data As ModuleConnectionData) As Boolean
    Function TryRemoveModuleConnection(websocket As WebSocketBase, ByRef data As ModuleConnectionData) As Boolean
    Sub PrintConnectedModuleInformation()

End Interface
