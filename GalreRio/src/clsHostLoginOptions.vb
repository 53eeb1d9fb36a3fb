' Holds the settings for a host login: a waiting time that starts at 30 seconds, router forcing,
' status messages, a progress sink and optional cancellation.
Imports System.Threading
Imports SiMon_Classes

Public Class clsHostLoginOptions

    Public Sub New()
        WaitingTimeInSeconds = 30
    End Sub

    Public Property WaitingTimeInSeconds
    Public Property ForceRouter As Boolean
    Public Property IsCancellationAllowed As Boolean
    Public Property CancellationToken As CancellationToken
    Public Property SendStatusMessages As Boolean

    Public Property Progress As IProgress(Of clsDateString)

    ''' <summary>
    ''' Setting the token here also switches IsCancellationAllowed on; assigning CancellationToken
    ''' directly leaves that flag as it was.
    ''' </summary>
    Public Sub SetCancellationToken(token As CancellationToken)
        CancellationToken = token
        IsCancellationAllowed = True
    End Sub


End Class
