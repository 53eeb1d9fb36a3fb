' Adds a tri-state check of whether a host instance has been started, mapping its status to Yes,
' No or Maybe.
Imports Microsoft.VisualBasic
Imports OneOf.Types
Imports SiMon_Classes

Public Module IHostInstanceExtensions

    Public Function HasBeenStarted(instance As IHostInstance) As OneOf.OneOf(Of OneOf.Types.Yes, OneOf.Types.No, OneOf.Types.Maybe)
        If instance Is Nothing Then
            Return New Maybe()
        End If
        Select Case instance.Status
            Case HostInstanceStatus.NotConfigured, HostInstanceStatus.ReadyToConfigure
                Return New No()
            ' ConfigurationInProgress already counts as started, so Yes covers configuring through
            ' stopping.
            Case HostInstanceStatus.ConfigurationInProgress, HostInstanceStatus.ReadyToStart, HostInstanceStatus.Running, HostInstanceStatus.Stopping
                Return New Yes()
            Case HostInstanceStatus.Failed
                Return New Maybe()
        End Select
        ' Any status not matched above also falls back to Maybe.
        Return New Maybe()
    End Function

End Module
