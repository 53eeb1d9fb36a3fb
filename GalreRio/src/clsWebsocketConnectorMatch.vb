' Builds a connector from an existing clsHostWebsocketConnector by copying its settings and
' re-creating its read and write entries field by field. It then adds a websocket client reference
' that XML serialization skips.
Imports System.Xml.Serialization
Imports SiMon_Classes

Public Class clsWebsocketConnectorMatch
    Inherits clsHostWebsocketConnector


    Public Sub New(connectorInfo As clsHostWebsocketConnector)

        Active = connectorInfo.Active
        Channel = connectorInfo.Channel
        ForceRouter = connectorInfo.ForceRouter
        ID = connectorInfo.ID
        IsRemoteConnection = connectorInfo.IsRemoteConnection
        Network = connectorInfo.Network
        Port = connectorInfo.Port
        sName = connectorInfo.sName
        Target = connectorInfo.Target

        ' Each entry is a new object, so this instance's lists never hold the source connector's
        ' read or write objects.
        For Each item In connectorInfo.Reads
            Dim newitem As New clsHostWebsocketRead
            newitem.Active = item.Active
            newitem.DKNewName = item.DKNewName
            newitem.refDKSName = item.refDKSName
            newitem.ID = item.ID
            newitem.RefDK = item.RefDK
            newitem.refDKSName = item.refDKSName
            newitem.refHost = item.refHost
            Reads.Add(newitem)
        Next


        For Each item In connectorInfo.Writes
            Dim newitem As New clsHostWebsocketWrite
            newitem.Active = item.Active
            newitem.DKNewName = item.DKNewName
            newitem.refDKSName = item.refDKSName
            newitem.ID = item.ID
            newitem.RefDK = item.RefDK
            newitem.refDKSName = item.refDKSName
            newitem.refHost = item.refHost
            Writes.Add(newitem)
        Next

    End Sub


    ''' <summary>
    ''' XmlIgnore keeps the live client out of serialized output, so only the copied connector
    ''' settings are written.
    ''' </summary>
    <XmlIgnore>
    Public Property WebsocketClient As clsWSClient


End Class
