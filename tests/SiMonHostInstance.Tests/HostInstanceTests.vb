Imports Castle.DynamicProxy

Public Class HostInstanceTests

    ''' <summary>An IHostInstance whose Status is the given one; SiMon_Host.Instance holds only the contract.</summary>
    Private Class StatusInterceptor
        Implements IInterceptor
        ''' <summary>
        ''' Every intercepted call returns this value, whatever member was called.
        ''' </summary>
        Public Status As HostInstanceStatus
        Public Sub Intercept(invocation As IInvocation) Implements IInterceptor.Intercept
            invocation.ReturnValue = Status
        End Sub
    End Class

    ''' <summary>
    ''' The expected index is 1 for NotConfigured and ReadyToConfigure, 2 for Failed, and 0 for the
    ''' statuses from ConfigurationInProgress to Stopping. Index 2 is also what a missing instance
    ''' gives.
    ''' </summary>
    <Theory>
    <InlineData(HostInstanceStatus.NotConfigured, 1)>
    <InlineData(HostInstanceStatus.ReadyToConfigure, 1)>
    <InlineData(HostInstanceStatus.ConfigurationInProgress, 0)>
    <InlineData(HostInstanceStatus.ReadyToStart, 0)>
    <InlineData(HostInstanceStatus.Running, 0)>
    <InlineData(HostInstanceStatus.Stopping, 0)>
    <InlineData(HostInstanceStatus.Failed, 2)>
    Public Sub HasBeenStarted_OfTheCachedInstance_FollowsItsStatus(status As HostInstanceStatus, expectedIndex As Integer)
        Dim cache As IHostInstanceCache = New HostInstanceCache()
        ' A proxy without a target, so the interceptor answers every member of IHostInstance.
        cache.HostInstance = New ProxyGenerator().CreateInterfaceProxyWithoutTarget(Of IHostInstance)(New StatusInterceptor With {.Status = status})

        Assert.Equal(expectedIndex, HasBeenStarted(cache.HostInstance).Index)
    End Sub

    <Fact>
    Public Sub HasBeenStarted_WithNoInstance_IsMaybe()
        Assert.True(HasBeenStarted(New HostInstanceCache().HostInstance).IsT2)
    End Sub
End Class
