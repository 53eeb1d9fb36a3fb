' Holds router connection settings and router state. Only AllowedRouterNetworks contains logic: it
' stores any assigned value as text and splits that text on "|" each time it is read.
Imports WebSockets.Client

''' <summary>
''' Holds information on my router
''' </summary>
Public Class RouterInformation
    Public Property RouterIsActive As Boolean
    Public Property LastReceivedViewerPing As Double
    Public Property Client As clsWSClientHostRouter
    Public Property AllowedCrossNetworks As String
    Public Property TargetNetwork As String
    Public Property TargetRouter As String
    Public Property IP As String
    Public Property Port As String
    Public Property Channel As String
    Private m_router_allowednetworks As String
    Public Property AllowedRouterNetworks As Object
        Get
            ' For example, "netA||netB|" yields netA and netB, because empty entries are dropped.
            ' A new list is built on every read, so changes to the returned list are not stored
            ' back.
            Return New List(Of String)(m_router_allowednetworks.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries))
        End Get
        Set(value As Object)
            ' Any object is accepted, and its ToString text becomes the stored value.
            m_router_allowednetworks = value.ToString
        End Set
    End Property
End Class
