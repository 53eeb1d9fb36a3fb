Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Public Class NetworkTests

    <Fact>
    Public Sub BroadcastHelloRequest_ArrivesAtTheTargetEncrypted()
        Dim crypt As New CryptWithSalt(SecureStrings.ConvertToSecureString("pw"), SecureStrings.ConvertToSecureString("salt"))
        Using receiver As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            receiver.Client.ReceiveTimeout = 5000
            ' Points the broadcast at loopback so that the local receiver gets the packet.
            modNetwork.BroadcastTarget = IPAddress.Loopback
            ' Port 0 lets the system pick the receiver's port, and that port is handed to the
            ' broadcast.
            BroadcastHelloRequest("PC1", crypt, CType(receiver.Client.LocalEndPoint, IPEndPoint).Port)

            Dim sender As IPEndPoint = Nothing
            ' The packet is ASCII text. Decrypted with the same key and salt, it reads: name,
            ' "_Viewer", "@requesthello", "SiMon", separated by '|'.
            Assert.Equal("PC1|_Viewer|@requesthello|SiMon", crypt.Decrypt(Text.Encoding.ASCII.GetString(receiver.Receive(sender))))
        End Using
    End Sub

    <Fact>
    Public Sub GetLocalIPv4Addresses_ListsThisMachinesAddresses()
        ' Non-loopback IPv4 unicast addresses, either of all interfaces or only of those that are
        ' up.
        Dim ipv4 = Function(upOnly As Boolean) New HashSet(Of IPAddress)(
            From n In NetworkInterface.GetAllNetworkInterfaces() Where Not upOnly OrElse n.OperationalStatus = OperationalStatus.Up
            From u In n.GetIPProperties().UnicastAddresses
            Where u.Address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(u.Address) Select u.Address)
        Dim listed As New HashSet(Of IPAddress)(GetLocalIPv4Addresses())

        ' The listed addresses must include every address of an up interface and contain nothing
        ' outside all interfaces' addresses. Interfaces that are not up may go either way.
        Assert.Subset(ipv4(False), listed)
        Assert.Superset(ipv4(True), listed)
    End Sub

End Class
