' IPAddress helpers: the broadcast calculation delegates to modNetwork, and ToIP parses text,
' returning Nothing for blank or invalid input instead of throwing.
Imports System.Net
Imports System.Runtime.CompilerServices

Public Module modIPAddressExtensions


    <Extension()>
    Public Function GetBroadcastAddress(address As IPAddress, subnetMaskAddress As IPAddress) As IPAddress

        Return modNetwork.GetBroadcastAddress(address, subnetMaskAddress)

    End Function

    <Extension()>
    Public Function ToIP(stringAddress As String) As IPAddress

        If String.IsNullOrWhiteSpace(stringAddress) = True Then Return Nothing

        Dim myIPAddress As IPAddress = Nothing
        If IPAddress.TryParse(stringAddress, myIPAddress) = False Then Return Nothing

        Return myIPAddress

    End Function

End Module
