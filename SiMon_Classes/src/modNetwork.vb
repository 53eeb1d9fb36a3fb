Option Explicit On
Option Infer Off
Option Strict On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Imports CryptoLib

Imports SiMon_Classes.CSharp

''' <summary>
''' Module for UDP discovery broadcasts and local IPv4 address lookup. Every public member except
''' GetBroadcastAddress logs and swallows its exceptions, so callers get an empty list, an empty
''' result or Nothing instead of an exception.
''' </summary>
Public Module modNetwork

    ' Settings so a run can point the broadcast and the local-IP probe at this machine.
    Public BroadcastTarget As Net.IPAddress = Net.IPAddress.Broadcast
    Public LocalIPProbeAddress As String = "8.8.8.8"

    ''' <summary>
    ''' Receivers only see this request if they listen on the same port; 18977 is used when no port
    ''' is given. The sender always identifies itself as a viewer instance.
    ''' </summary>
    Public Sub BroadcastHelloRequest(senderName As String, encryption As ICrypt, Optional port As Integer = 18977)

        Try
            ' "@requesthello" is not "@hello", so SendUDP appends both items as they are instead
            ' of its fixed hello tail.
            Dim dataList As New List(Of String) From {"@requesthello", "SiMon"}
            Call BroadcastUDP(senderName, clsSiMonInstanz.InstanzTyp._Viewer, port, dataList, encryption)
        Catch ex As Exception
            Call LogError(ex, True)
        End Try

    End Sub

    Public Sub BroadcastUDP(senderName As String, senderType As clsSiMonInstanz.InstanzTyp, port As Integer, data As List(Of String), encryption As ICrypt)

        Try

            ' Goes to BroadcastTarget (255.255.255.255 by default). SendUDP sends once per local IPv4
            ' address, so a host with several adapters emits one datagram per adapter.
            Call SendUDP(senderName, senderType, BroadcastTarget, port, data, encryption)

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the expected data frame on the subscribers (UDP) server side
    ''' UDP Messages consist strings, splitted by a pipe from each other. E.g. "Message", "Content1", "Content2", ...
    ''' Hello Message format is:
    ''' @hello|SiMon
    ''' </summary>
    Public Sub SendUDP(senderName As String, senderType As clsSiMonInstanz.InstanzTyp, ip As Net.IPAddress, port As Integer, data As List(Of String), encryption As ICrypt)
        ' ASCII encoding replaces every character above 127 with '?', so only ASCII encrypted text
        ' arrives unchanged.
        Dim enc As New System.Text.ASCIIEncoding()
        Dim sendbuff As Byte()
        Dim msg As String

        Try

            ' With no local IPv4 address the loop runs zero times, and nothing is sent or logged.
            Dim validLocalIPList As List(Of System.Net.IPAddress) = GetLocalIPv4Addresses()

            For Each item As System.Net.IPAddress In validLocalIPList
                Try

                    ' Binding to one local address with port 0 lets the OS choose the port and
                    ' makes the datagram leave through that adapter. The inner Try logs a failing
                    ' adapter and still lets the remaining ones send.
                    Using client As New UdpClient(New System.Net.IPEndPoint(item, 0))

                        ' Without the Broadcast option, sending to a broadcast address fails with
                        ' a socket error. DontRoute keeps the datagram on the directly attached
                        ' network.
                        client.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket,
                                                           Net.Sockets.SocketOptionName.Broadcast,
                                                           1)
                        client.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket,
                                                           Net.Sockets.SocketOptionName.DontRoute,
                                                           1)
                        client.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.IP,
                                                           Net.Sockets.SocketOptionName.IpTimeToLive,
                                                           True)
                        client.EnableBroadcast = True

                        Dim delimiter As String = "|"
                        Dim builder As New StringBuilder
                        ' Frame layout is senderName|senderType|item1|item2..., e.g.
                        ' "PC1|_Viewer|@requesthello|SiMon". The enum member name is sent, not its
                        ' number.
                        builder.Append(senderName).Append(delimiter)
                        builder.Append(senderType.ToString)
                        If data.Count > 0 Then
                            ' Only the first item is checked. For "@hello" the rest of the list is
                            ' ignored and "@hello|SiMon" is always sent.
                            If data(0) = "@hello" Then
                                builder.Append(delimiter).Append("@hello").Append(delimiter).Append("SiMon")
                            Else
                                For Each it As String In data
                                    ' The first null, empty or whitespace item ends the message,
                                    ' and later items are dropped. An item containing "|" becomes
                                    ' extra fields in the frame.
                                    If String.IsNullOrWhiteSpace(it) = True Then
                                        Exit For
                                    End If
                                    builder.Append(delimiter).Append(it)
                                Next
                            End If
                        End If
                        msg = builder.ToString

                        'Encrypt the full message just before transmission.
                        Dim encrString As String = encryption.Encrypt(msg)

                        sendbuff = enc.GetBytes(encrString)
                        client.Send(sendbuff, sendbuff.Length, New System.Net.IPEndPoint(ip, port))

                    End Using

                Catch ex As Exception
                    Call LogError(ex, True)
                End Try


            Next

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

    End Sub

    Public Function GetBroadcastAddressInformation() As List(Of IPAddressInfo)
        Dim result As New List(Of IPAddressInfo)

        'Due to the recent breaking changes in "IPGlobalProperties:GetUnicastAddresses()" in .NET 5.0
        'it is not possible to use IPGlobalProperties:GetUnicastAddresses() on multiple different platforms.
        'Therefore GetUnicastAddresses() is NOT USED here.
        If IsLinux() = True Then
            Dim linuxUnicastAddressList As List(Of IPAddressInfo) = GetLocalIPv4AddressInfoForLinux()
            result.AddRange(linuxUnicastAddressList)
        Else
            Dim windowsUnicastAddressList As List(Of IPAddressInfo) = GetLocalIPv4AddressInfoForWindows()
            result.AddRange(windowsUnicastAddressList)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets all local IP addresses of the current PC (Inet4 AddressFamily only).
    ''' </summary>
    Public Function GetLocalIPv4Addresses(ipFilter As String) As List(Of System.Net.IPAddress)

        If String.IsNullOrWhiteSpace(ipFilter) = True Then
            ' The cast selects the IEnumerable overload rather than this String overload. Nothing
            ' there means no filtering.
            Return GetLocalIPv4Addresses(CType(Nothing, IEnumerable(Of String)))
        Else
            Return GetLocalIPv4Addresses(New List(Of String) From {ipFilter})
        End If

    End Function

    ''' <summary>
    ''' Returns the list of application relevant local IPv4 IP addresses.
    ''' </summary>
    Public Function GetLocalIPv4Addresses(Optional ipFilter As IEnumerable(Of String) = Nothing) As List(Of System.Net.IPAddress)

        Dim result As New List(Of System.Net.IPAddress)

        Try

            Dim allUnicastAddresses As New List(Of System.Net.IPAddress)
            If IsLinux() = True Then
                Dim linuxUnicastAddressList As List(Of System.Net.IPAddress) = GetLocalIPv4AddressesForLinux()
                allUnicastAddresses.AddRange(linuxUnicastAddressList)
            Else
                Dim windowsUnicastAddressList As List(Of System.Net.IPAddress) = GetLocalIPv4AddressesForWindows()
                allUnicastAddresses.AddRange(windowsUnicastAddressList)
            End If

            'Find all local unicast (Stations/Clients/Servers) that can be used for broadcast
            Dim validLocalIPList As IEnumerable(Of System.Net.IPAddress)
            If ipFilter Is Nothing Then
                validLocalIPList = allUnicastAddresses
            Else
                validLocalIPList = From address As System.Net.IPAddress In allUnicastAddresses
                                   Where ipFilter.Contains(address.ToString) = True
                                   Select address
            End If
            If validLocalIPList IsNot Nothing AndAlso validLocalIPList.Any = True Then
                result.AddRange(validLocalIPList)
            End If

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Gets all local IP addresses of the current PC (Inet4 AddressFamily only) for WINDOWS platform.
    ''' </summary>
    Public Function GetLocalIPv4AddressesForWindows() As List(Of System.Net.IPAddress)

        Dim result As New List(Of System.Net.IPAddress)

        Try

            Dim host As String
            Dim hostEntry As IPHostEntry
            Dim ipAddresse() As IPAddress

            'Get all local IPs
            host = Dns.GetHostName
            ' The result depends on host name resolution, not on adapter enumeration. A resolution
            ' failure is logged and gives an empty list.
            hostEntry = Dns.GetHostEntry(host)

            ipAddresse = hostEntry?.AddressList

            'Add all valid local IP to the SiMon list
            Dim validLocalIPList As IEnumerable(Of System.Net.IPAddress) = ipAddresse?.Where(Function(ip As Net.IPAddress) ip.AddressFamily = Sockets.AddressFamily.InterNetwork AndAlso
                                                                                                 System.Net.IPAddress.IsLoopback(ip) = False)
            If validLocalIPList IsNot Nothing AndAlso validLocalIPList.Any = True Then
                result.AddRange(validLocalIPList)
            End If

        Catch ex As Exception
            Call LogError(ex, True)
        End Try


        Return result
    End Function

    ''' <summary>
    ''' Gets all local IP addresses of the current PC (Inet4 AddressFamily only) for Linux platform.
    ''' </summary>
    Public Function GetLocalIPv4AddressesForLinux() As List(Of System.Net.IPAddress)

        Dim result As New List(Of System.Net.IPAddress)

        Try

            ' This guard keeps the ifconfig call from running on other platforms, which get an
            ' empty list.
            If IsLinux() = False Then
                Return result
            End If

            Dim infoList As List(Of IPAddressInfo) = GetLocalIPv4AddressInfoForLinux()

            Dim validLocalIPList As IEnumerable(Of System.Net.IPAddress) = From info As IPAddressInfo In infoList
                                                                           Select info.IP

            If validLocalIPList IsNot Nothing AndAlso validLocalIPList.Any = True Then
                result.AddRange(validLocalIPList)
            End If

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    Public Function GetLocalIPv4AddressInfoForLinux() As List(Of IPAddressInfo)

        Dim result As New List(Of IPAddressInfo)

        Try

            If IsLinux() = False Then
                Return result
            End If

            'Found here: https://www.maketecheasier.com/find-ip-address-linux/
            Dim infoList As List(Of IPAddressInfo) = Cli.ExecuteIfConfig()

            result = (From info As IPAddressInfo In infoList
                      Where Net.IPAddress.IsLoopback(info.IP) = False).ToList

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    Public Function GetLocalIPv4AddressInfoForWindows() As List(Of IPAddressInfo)

        Dim result As New List(Of IPAddressInfo)

        Try

            Dim ipList As List(Of System.Net.IPAddress) = GetLocalIPv4AddressesForWindows()
            For Each item As System.Net.IPAddress In ipList
                ' No subnet mask is known here, so the limited broadcast address stands in for a
                ' directed one.
                Dim info As New IPAddressInfo(item, Nothing, System.Net.IPAddress.Broadcast)
                result.Add(info)
            Next

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Gets the most relevant local IPv4 IP addresse of the current computer. If it does not have access to the internet an error is expected.
    ''' Uses the default gateway to identify the correct local IP address. At least it should.
    ''' This address should be the one which used for accessing the internet (in most common situations).
    ''' </summary>
    Public Function GetLocalIPv4AddressesUsingGoogleDNS() As System.Net.IPAddress

        Dim result As System.Net.IPAddress = Nothing

        Try

            Using udpSocket As Socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.IP)

                udpSocket.Connect(LocalIPProbeAddress, 65530)

                'https://stackoverflow.com/questions/6803073/get-local-ip-address
                Dim endPoint As IPEndPoint = CType(udpSocket.LocalEndPoint, IPEndPoint)
                ' Returning inside Using still disposes the socket.
                Return endPoint.Address

            End Using

        Catch ex As Exception
            Call LogError(ex, True)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Directed broadcast is the address OR the inverted mask. An IPv4 address with an IPv6 mask (4
    ''' vs 16 bytes) is rejected.
    ''' </summary>
    Public Function GetBroadcastAddress(address As System.Net.IPAddress, subnetMask As System.Net.IPAddress) As System.Net.IPAddress

        Dim ipAdressBytes As Byte() = address.GetAddressBytes()
        Dim subnetMaskBytes As Byte() = subnetMask.GetAddressBytes()

        If ipAdressBytes.Length <> subnetMaskBytes.Length Then
            Throw New ArgumentException("Lengths of IP address and subnet mask do not match.")
        End If

        Dim broadcastAddress As Byte() = New Byte(ipAdressBytes.Length - 1) {}
        For i As Integer = 0 To broadcastAddress.Length - 1
            broadcastAddress(i) = CType(ipAdressBytes(i) Or (subnetMaskBytes(i) Xor 255), Byte)
        Next

        Return New System.Net.IPAddress(broadcastAddress)

    End Function

End Module
