Imports System.Collections.ObjectModel
Imports System.Threading

''' <summary>
''' Holds my punchthrough information
''' </summary>
Public Class PunchThroughInformation
    Public Property Clients As New ObservableCollection(Of clsActivePunchThrough)
    ''' <summary>
    ''' A single-slot semaphore, so at most one holder at a time.
    ''' </summary>
    Public Property Semaphore As New SemaphoreSlim(1, 1)
End Class
