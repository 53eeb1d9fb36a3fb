Imports System.Net
Imports System.Net.Sockets
Imports SiMon_Common.DB

' Needs the Firebird server, database and user that .ci/run creates (README: "Firebird for the tests").
Public Class DBConnectionTestTests
    ''' <summary>
    ''' The database path on the Firebird server that the CI run sets up.
    ''' </summary>
    Private Const FirebirdDatabase As String = "/tmp/simon_ci.fdb"
    Private ReadOnly _Tester As IDBConnectionTest = New DBConnectionTest()

    <Fact>
    Public Sub Firebird_RightPassword_ReturnsSuccessWithParametersAndNoPassword()
        Dim result = _Tester.TestDBConnection(enumDBType.firebird, "127.0.0.1", FirebirdDatabase, "tester", "tester_pw")

        ' On failure, the message shows the exception text when the result holds one.
        Assert.True(result.IsT0, If(result.IsT2, result.AsT2.ToString(), "Error"))
        Dim used = result.AsT0.Value
        ' No port was passed, yet 3050 is reported back, and the password is not part of the
        ' returned parameters.
        Assert.Equal((enumDBType.firebird, "127.0.0.1", FirebirdDatabase, "tester", 3050), (used.DBType, used.DBServer, used.DBLocationOrAlias, used.User, used.Port))
    End Sub

    <Fact>
    Public Sub Firebird_WrongPassword_ReturnsTheException()
        ' A rejected login ends in the exception branch (T2), not in Error.
        Dim result = _Tester.TestDBConnection(enumDBType.firebird, "127.0.0.1", FirebirdDatabase, "tester", "wrong")

        Assert.True(result.IsT2)
    End Sub

    <Fact>
    Public Sub UnsupportedType_ReturnsErrorWithoutConnecting()
        ' An unsupported type ends in Error (T1) before any connection is tried.
        Dim result = _Tester.TestDBConnection(enumDBType.unknown, "127.0.0.1", FirebirdDatabase, "tester", "tester_pw")

        Assert.True(result.IsT1)
    End Sub

    <Fact>
    Public Sub SqlServer_NothingListening_ReturnsTheException()
        ' The port is released before use, so the connection attempt is refused and ends in the
        ' exception branch.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim freePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()

        Dim result = _Tester.TestDBConnection(enumDBType.sqlserver, "127.0.0.1", "master", "sa", "pw", freePort)

        Assert.True(result.IsT2)
    End Sub
End Class
