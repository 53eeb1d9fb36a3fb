''' <summary>
''' Holds information on the UDP Server part
''' </summary>
Public Class UDPInformation
    ''' <summary>
    ''' Both strings stay Nothing until they are assigned.
    ''' </summary>
    Public Property ListenIP As String
    Public Property CachedIPs As String
End Class
