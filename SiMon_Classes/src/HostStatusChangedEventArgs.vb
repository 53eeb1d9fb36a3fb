''' <summary>
''' Carries the previous and the new HostInstanceStatus of a host status change to event handlers.
''' </summary>
Public Class HostStatusChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal oldStatus As HostInstanceStatus, ByVal newStatus As HostInstanceStatus)
        Me._OldStatus = oldStatus
        Me._NewStatus = newStatus
    End Sub

    Public ReadOnly Property OldStatus As HostInstanceStatus
    Public ReadOnly Property NewStatus As HostInstanceStatus
End Class
