''' <summary>
''' Each test runs a router (WebSockets.Server's WebServer) on a free loopback port and the host stand-in joined to it as the host of a
''' fresh network, with one user and one data point; the viewer side is GalreRio's own.
''' </summary>
Public Class HostLoginTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new class instance for every test, so each test gets its own GUID network
    ''' name, its own router and its own joined host, and no login or data leaks between tests.
    ''' </summary>
    Private ReadOnly _Network As String = Guid.NewGuid().ToString()
    Private ReadOnly _Server As WebServer
    Private ReadOnly _Host As SiMonHost.HostStandIn
    Private ReadOnly _Login As clsHostLogin

    Public Sub New()
        Dim logger As New WebSocketLogger()
        _Server = New WebServer(New ServiceFactory(Nothing, logger), logger)
        ' Listen's return value is used as the port for both sides, so the host and the login
        ' always reach this test's router.
        Dim port = _Server.Listen()
        Dim dataFile = Path.GetTempFileName()
        ' The data gives user anna with password pw, startup schema Main and tag hall, and data
        ' point Temp with two values on the first day and 19 on the next. The 19 is the last value
        ' the init test expects, and the two first-day values are what the diagram test expects.
        File.WriteAllText(dataFile, "{users:[{name:'anna',password:'pw',type:'Admin',startupSchema:'Main',xamlTag:'hall'}],datapoints:[{name:'Temp'," &
                          "type:'Numeric',unit:'°C',values:[{time:'2024-05-01T10:00:00',value:20.5},{time:'2024-05-01T11:00:00',value:21},{time:'2024-05-02T10:00:00',value:19}]}]}")
        _Host = New SiMonHost.HostStandIn(dataFile)
        ' A constructor cannot await, so .Result blocks here. If the host fails to join as the
        ' network's host, the assertion fails and no test in the class runs.
        Assert.True(_Host.ConnectAsync("127.0.0.1", port, _Network).Result)
        _Login = New clsHostLogin("127.0.0.1", port, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The host is closed before the router is disposed, so it leaves while its router is still
        ' there.
        _Host.Close()
        _Server.Dispose()
    End Sub

    Private Async Function LoggedInSocket() As Task(Of IWebsocket)
        ' This does not check WasSuccessful, so a failed login shows up later in the calling test.
        Return (Await _Login.TryLoginAsync(_Network, True, "anna", "pw")).ResultingSocket
    End Function

    <Fact>
    Public Async Function TryLoginAsync_WithTheRightPassword_YieldsAUsableSocket() As Task
        Dim result = Await _Login.TryLoginAsync(_Network, True, "anna", "pw")
        Assert.True(result.WasSuccessful)
        Assert.Equal(("Main", "hall"), (result.StartupSchema, result.UserXamlTag))
        Assert.True(result.ResultingSocket.ConnectionUsable)
        ' Each test closes the socket it opened itself, because Dispose only closes the host and
        ' the router.
        result.ResultingSocket.ManuallyClose()
    End Function

    <Fact>
    Public Async Function TryLoginAsync_WithAWrongPasswordOrAnUnknownNetwork_FailsWithItsReason() As Task
        Dim wrongPassword = Await _Login.TryLoginAsync(_Network, True, "anna", "other")
        ' With a wrong password the socket still connects and only the login step fails
        ' (CouldNotLogin, detail Unknown). With an unknown network name the attempt fails earlier,
        ' at CouldNotConnectSocket.
        Assert.Equal((UnsuccessfulHostRequestReason.CouldNotLogin, UnsuccessfulHostRequestReason.Unknown), (wrongPassword.UnsuccessfulReason, wrongPassword.UnsuccessfulDetailReason))
        Dim unknownNetwork = Await _Login.TryLoginAsync(Guid.NewGuid().ToString(), True, "anna", "pw")
        Assert.Equal(UnsuccessfulHostRequestReason.CouldNotConnectSocket, unknownNetwork.UnsuccessfulReason)
    End Function

    <Fact>
    Public Async Function InitRequest_OnTheLoggedInSocket_ReturnsTheHostsDKs() As Task
        Dim socket = Await LoggedInSocket()
        Dim cache = NewCache()
        Dim sender As New TestSender(cache, socket)
        ' The sender only raises InitRequestDone; this handler fills the cache from the answer the
        ' way the viewer does. Without it, nothing would put Temp into the cache.
        AddHandler sender.InitRequestDone, Sub(s, e) clsCacheBase.FillCacheFromWebsocket(e.Cache, e.DataItem)

        Assert.True(Await sender.SendInitRequestAndWaitForAnswerAsync(CancellationToken.None, 10))
        Dim dk = cache.NewDKCacheDictionary("Temp")
        Assert.Equal(("19", "°C"), (dk.LastValue, dk.Einheit))
        socket.ManuallyClose()
    End Function

    <Fact>
    Public Async Function RequestDiagramData_ReturnsTheValuesOfTheAskedWindow() As Task
        Dim socket = Await LoggedInSocket()
        Dim cache = NewCache()
        ' What IxvaNor.Library's handler does with the answer: hand the values to the waiting callback.
        AddHandler socket.JObjectReceived, Sub(s, j)
                                               ' Only answers to the diagram request are handled
                                               ' here; every other message on the socket is
                                               ' ignored.
                                               If j.Value(Of String)("m") <> "requestdiagrammcomp" Then Return
                                               ' The answer's "c_id" picks the callback that the
                                               ' request registered in the cache. Its "value" is a
                                               ' compressed, serialised collection, which is
                                               ' unpacked into a queue.
                                               cache.CachedCallBacks(j.Value(Of String)("c_id")).ReturnValue = New ConcurrentQueue(Of clsValueDate)(
                                                   DecompressAndDeserialize(Of ObservableCollection(Of clsValueDate))(j.Value(Of String)("value")))
                                           End Sub

        ' The window runs from the start of the first day to 23:00, so only its two values, 20.5
        ' and 21, fall inside; the next day's 19 does not.
        Dim values = New TestSender(cache, socket).RequestDiagramDataAndWaitForResult("Temp", New Date(2024, 5, 1), New Date(2024, 5, 1, 23, 0, 0), CancellationToken.None, 10)
        Assert.Equal({20.5, 21.0}, values.Select(Function(v) v.WertNumeric))
        socket.ManuallyClose()
    End Function

End Class
