' Bundles the host's runtime state: its instance identity, its startup time and one information
' object for each subsystem (UDP, webserver, router, redundancy, websocket connectors and
' punch-through). The constructor creates the subsystem objects once and exposes them through
' read-only properties, so callers can change their contents but never replace them. The getter
' methods return the live server or client object held in the matching sub-object, so callers see
' whatever that sub-object holds at the moment, possibly Nothing. LoadAfterCacheReload copies the
' redundancy-master data configuration from a freshly reloaded cache into RedundancyInfo.
Imports WebSockets.Server
Imports SiMon_Classes

''' <summary>
''' Holds the Cache containing all current information for my websocket host
''' </summary>
Public Class HostWebsocketCache
    Implements IHostWebsocketCache

    ''' <summary>
    ''' Initializes a new information cache
    ''' </summary>
    Public Sub New()
        ' All six sub-objects must be created here because their properties are ReadOnly, and the
        ' getter methods below dereference them without checking for Nothing.
        UDPInfo = New UDPInformation
        WebserverInfo = New WebserverInformation
        RouterInfo = New RouterInformation
        RedundancyInfo = New RedundancyInformation
        WebsocketConnectorInfo = New WebsocketConnectorsInformation
        PunchThroughInfo = New PunchThroughInformation
    End Sub

#Region "My information"

    Public Property InstanceName As String Implements IHostWebsocketCache.InstanceName
    Public Property InstanceType As clsSiMonInstanz.InstanzTyp Implements IHostWebsocketCache.InstanceType
    Public Property StartUpTime As Date Implements IHostWebsocketCache.StartUpTime
    Public ReadOnly Property UDPInfo As UDPInformation Implements IHostWebsocketCache.UDPInfo
    Public ReadOnly Property WebserverInfo As WebserverInformation Implements IHostWebsocketCache.WebserverInfo
    Public ReadOnly Property RouterInfo As RouterInformation Implements IHostWebsocketCache.RouterInfo
    Public ReadOnly Property RedundancyInfo As RedundancyInformation Implements IHostWebsocketCache.RedundancyInfo
    Public ReadOnly Property WebsocketConnectorInfo As WebsocketConnectorsInformation Implements IHostWebsocketCache.WebsocketConnectorInfo
    Public ReadOnly Property PunchThroughInfo As PunchThroughInformation Implements IHostWebsocketCache.PunchThroughInfo

#End Region

    Public Function GetWebserver() As WebServer Implements IHostWebsocketCache.GetWebserver
        Return WebserverInfo.Server
    End Function


    Public Function GetRouterClient() As clsWSClientHostRouter Implements IHostWebsocketCache.GetRouterClient
        Return RouterInfo.Client
    End Function


    ''' <summary>
    ''' Returns Nothing until a client is assigned, because the RedundancyInformation constructor
    ''' sets Client to Nothing.
    ''' </summary>
    Public Function GetRedundancyClient() As clsWSClient Implements IHostWebsocketCache.GetRedundancyClient
        Return RedundancyInfo.Client
    End Function


    Public Function GetWebsocketConnectorClients() As IEnumerable(Of clsWebsocketConnectorMatch) Implements IHostWebsocketCache.GetWebsocketConnectorClients
        Return WebsocketConnectorInfo.Clients
    End Function


    Public Function GetPunchThroughClients() As IEnumerable(Of clsActivePunchThrough) Implements IHostWebsocketCache.GetPunchThroughClients
        Return PunchThroughInfo.Clients
    End Function


    Public Sub LoadAfterCacheReload(cache As clsCacheBase) Implements IHostWebsocketCache.LoadAfterCacheReload
        Dim DK As clsDataKonfig = cache.xNetDKRedundanzIsMaster
        ' If the reloaded cache has no entry, the previous configuration is kept rather than
        ' cleared, so RedundancyInfo keeps the last known master configuration.
        If DK IsNot Nothing Then
            RedundancyInfo.IsRedundancyMasterDK = DK
        End If
    End Sub

End Class
