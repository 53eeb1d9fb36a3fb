' Bundles what a handler needs for one incoming websocket request: the cache, the socket, the
' parsed JSON item, its raw text, the method and callback ID tokens, and an answer object.
' GenerateRequestArgs takes the method from key "m" and the callback ID from key "c_id" and then
' calls the constructor.
Imports Newtonsoft.Json.Linq
Imports SiMon_Classes

Public Class clsWebsocketRequestArgs

    Public Sub New(cache As clsCacheBase, socket As IWebsocket, dataItem As JObject, originalRequestText As String, method As JToken, callBackID As JToken, answerItem As JObject)
        Me._Cache = cache
        Me._Socket = socket
        Me._OriginalRequestText = originalRequestText
        Me._DataItem = dataItem
        Me._Method = method
        Me._CallBackID = callBackID
        Me.AnswerItem = answerItem
    End Sub

    Public ReadOnly Property Cache As clsCacheBase
    Public ReadOnly Property Socket As IWebsocket
    Public ReadOnly Property OriginalRequestText As String
    Public ReadOnly Property DataItem As JObject
    Public ReadOnly Property Method As JToken
    Public ReadOnly Property CallBackID As JToken

    ''' <summary>
    ''' This is the only property that can be replaced after construction.
    ''' </summary>
    Public Property AnswerItem As JObject

    Public Shared Function GenerateRequestArgs(cache As clsCacheBase, socket As IWebsocket, dataItem As JObject, Optional originalRequestText As String = "", Optional answerItem As JObject = Nothing) As clsWebsocketRequestArgs
        ' With a null dataItem the null-conditional calls give Nothing for both tokens instead of
        ' throwing, and a missing key also yields Nothing from JObject.GetValue.
        Dim calledback_ID = dataItem?.GetValue("c_id")
        Dim method = dataItem?.GetValue("m")

        Return New clsWebsocketRequestArgs(cache, socket, dataItem, originalRequestText, method, calledback_ID, answerItem)
    End Function

End Class
