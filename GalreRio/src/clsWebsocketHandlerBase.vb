Imports System.Collections.ObjectModel
Imports CommunityToolkit.Mvvm.Messaging
Imports Newtonsoft.Json.Linq
Imports SiMon_Classes
Imports WebSockets.Events

''' <summary>
''' Handles one received request; the handler table maps the request's "m" to it.
''' </summary>
Public Delegate Sub WebsocketRequestHandler(args As clsWebsocketRequestArgs)

''' <summary>
''' Receives the requests a host sends over the socket and hands each to the handler the derived class
''' registers for its method name (compared in lower case). It also owns the sender for this socket.
''' </summary>
Public MustInherit Class clsWebsocketHandlerBase
    Implements IWebsocketHandler

    Public Sub New(cache As clsCacheBase, socket As IWebsocket, messenger As IMessenger, Optional logger As ILogger = Nothing, Optional debug As Boolean = False)
        _Cache = cache
        _Socket = socket
        _Messenger = messenger
        _Logger = logger
        _Debug = debug
        _RequestHandler = New Dictionary(Of String, WebsocketRequestHandler)(GetRequestHandler(), StringComparer.OrdinalIgnoreCase)
        AddHandler _Socket.TextReceived, AddressOf SocketTextReceived
    End Sub

    Protected ReadOnly _Cache As clsCacheBase
    Protected ReadOnly _Socket As IWebsocket
    Protected ReadOnly _Messenger As IMessenger
    Protected ReadOnly _Logger As ILogger
    Protected ReadOnly _Debug As Boolean
    Private ReadOnly _RequestHandler As Dictionary(Of String, WebsocketRequestHandler)
    Private _Sender As IWebsocketSender

    Public ReadOnly Property Socket As IWebsocket Implements IWebsocketHandler.Socket
        Get
            Return _Socket
        End Get
    End Property

    ''' <summary>
    ''' Created on first read, after the derived constructor has run, so InitWebsocketSender sees the
    ''' derived class's fields. Its answered init request raises OnInitRequestDone.
    ''' </summary>
    Public Property Sender As IWebsocketSender Implements IWebsocketHandler.Sender
        Get
            If _Sender Is Nothing Then
                Dim newSender As IWebsocketSender = InitWebsocketSender(_Cache)
                _Sender = newSender
                AddHandler newSender.InitRequestDone, AddressOf OnInitRequestDone
            End If
            Return _Sender
        End Get
        Protected Set(value As IWebsocketSender)
            _Sender = value
        End Set
    End Property

    Protected MustOverride Function GetRequestHandler() As Dictionary(Of String, WebsocketRequestHandler)

    Protected MustOverride Function InitWebsocketSender(cache As clsCacheBase) As IWebsocketSender

    Protected Overridable Sub OnInitRequestDone(sender As Object, e As clsWebsocketRequestArgs)
    End Sub

    Private Sub SocketTextReceived(sender As Object, e As TextFrameEventArgs)
        Try
            Dim args = clsWebsocketRequestArgs.GenerateRequestArgs(_Cache, _Socket, JObject.Parse(e.Text), e.Text)
            Dim handler As WebsocketRequestHandler = Nothing
            If args.Method IsNot Nothing AndAlso _RequestHandler.TryGetValue(args.Method.ToString, handler) Then
                handler(args)
            End If
        Catch ex As Exception
            _Logger?.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' "d" is "name|value[|timestamp]" of a data point in the cache; unknown names are skipped.
    ''' </summary>
    Protected Sub RealTimeDK(args As clsWebsocketRequestArgs)
        SetDKValue(args.Cache, modWebsocket.TryReadData(args.DataItem, ID_DATA))
    End Sub

    ''' <summary>
    ''' As RealTimeDK, with "d" as Base64 of the UTF-8 text.
    ''' </summary>
    Protected Sub RealTimeDKBase64(args As clsWebsocketRequestArgs)
        Dim data As String = modWebsocket.TryReadData(args.DataItem, ID_DATA)
        SetDKValue(args.Cache, Text.Encoding.UTF8.GetString(Convert.FromBase64String(data)))
    End Sub

    Private Sub SetDKValue(cache As clsCacheBase, data As String)
        Dim dk As clsDataKonfig = Nothing
        Dim value As String = Nothing
        Dim timestamp As Date
        Dim parts As String() = Nothing
        If WebsocketDKParser.ParseRealTimeDK(data, cache, dk, value, timestamp, parts) Then
            ' The timestamp goes first, so it is in place when the value change is raised.
            dk.lastvalueupdate(False, 1) = timestamp
            dk.LastValue = value
        End If
    End Sub

    ''' <summary>
    ''' The data points under "value" (compressed) update the cached ones of the same name, the others
    ''' are added. The waiting callback of "c_id" gets the received list; when any data point was added,
    ''' an IncreaseImportCountMessage is sent. Returns the added data points.
    ''' </summary>
    Protected Function HandleRequestDKsCompRequestReturnCreatedDKs(args As clsWebsocketRequestArgs) As List(Of clsDataKonfig)
        Dim createdDKs As New List(Of clsDataKonfig)
        Dim receivedDKs = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of clsDataKonfig))(args.DataItem, "value")
        If receivedDKs Is Nothing Then Return createdDKs

        For Each receivedDK In receivedDKs
            Dim cachedDK As clsDataKonfig = Nothing
            If args.Cache.NewDKCacheDictionary.TryGetValue(receivedDK.sName, cachedDK) Then
                args.Cache.OverrideDKProperties(cachedDK, receivedDK)
            Else
                args.Cache.DKCacheAdd(receivedDK, True)
                createdDKs.Add(receivedDK)
            End If
        Next

        Dim callBackHandler As clsCallBackHandler = Nothing
        If args.CallBackID IsNot Nothing AndAlso args.Cache.CachedCallBacks.TryGetValue(args.CallBackID.ToString, callBackHandler) Then
            callBackHandler.ReturnValue = receivedDKs
        End If
        If createdDKs.Count > 0 Then _Messenger?.Send(New IncreaseImportCountMessage())
        Return createdDKs
    End Function

    Protected Shared Function TryReadDataDecompressAndDeserialize(Of T)(dataItem As JObject, dataIdentifier As String) As T
        Return modWebsocket.TryReadDataDecompressAndDeserialize(Of T)(dataItem, dataIdentifier)
    End Function

    Public Sub CleanUp() Implements IWebsocketHandler.CleanUp
        RemoveHandler _Socket.TextReceived, AddressOf SocketTextReceived
    End Sub
End Class
