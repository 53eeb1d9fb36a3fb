Imports SiMon_Classes
Imports WebSockets.Client

''' <summary>
''' Holds information for the redundancy
''' </summary>
Public Class RedundancyInformation

    ''' <summary>
    ''' Initializes a new redundancyinformation
    ''' </summary>
    Public Sub New()
        Client = Nothing
    End Sub

    Public Property IPs As String
    Public Property IsRedundancyMasterDK As clsDataKonfig
    Public Property Client As clsWSClient

    ''' <summary>
    ''' IsRedundancyMasterDK must be set first, through LoadAfterCacheReload. Returns True only
    ''' when lastvaluebool returns 1.
    ''' </summary>
    Public Function IsRedundancyMaster() As Boolean
        Return 1 = IsRedundancyMasterDK.lastvaluebool(True, 1I)
    End Function
End Class
