' Lists the connection states of a websocket, each carrying a Description attribute with display
' text that System.ComponentModel can read. Unknown is set explicitly to 0, so it is the value of
' an unset field, and the other members count up from 1.
Imports System.ComponentModel

Public Enum enumConnectionInformation
    <Description("Unknown status")>
    wsConnInfo_unknown = 0

    <Description("Disconnected")>
    wsConnInfo_disconnected

    <Description("Connected")>
    wsConnInfo_connected

    <Description("Connected via router")>
    wsConnInfo_connectedRouter

    <Description("Connected locally")>
    wsConnInfo_connectedLocal

    <Description("Connected peer-to-peer")>
    wsConnInfo_connectedPunchThrough

    <Description("Connection init")>
    wsConnInfo_inInit

    <Description("Trying to connect to router")>
    wsConnInfo_tryingToConnectToRouter

    <Description("Trying to connect locally")>
    wsConnInfo_tryingToConnectLocal

    <Description("Trying to connect peer-to-peer")>
    wsConnInfo_tryingToConnectPunchThrough
End Enum
