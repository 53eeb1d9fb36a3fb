' Reports an init request's result: either a reason from the nested enum, or on success the raw
' answer text with its parsed JSON object.
Imports Newtonsoft.Json.Linq

Public Class clsInitRequestResultArgs

    Public Enum UnsuccessfulInitRequestReason
        Unknown
        Timeout
        NoPayload
        Cancelled
    End Enum

    Public ReadOnly Property WasSuccessful As Boolean = False
    Public ReadOnly Property AnswerText As String
    Public ReadOnly Property AnswerItem As JObject
    Public ReadOnly Property UnsuccessfulReason As UnsuccessfulInitRequestReason


    ''' <summary>
    ''' On failure WasSuccessful stays False and both answer properties stay Nothing.
    ''' </summary>
    Public Sub New(unsuccessfulReason As UnsuccessfulInitRequestReason)
        Me.UnsuccessfulReason = unsuccessfulReason
    End Sub

    Public Sub New(answerText As String, answerItem As JObject)
        _WasSuccessful = True
        _AnswerText = answerText
        _AnswerItem = answerItem
    End Sub

End Class
