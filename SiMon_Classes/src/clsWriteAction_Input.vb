''' <summary>
''' Carries one value to be written, together with its timestamp and routing flags. The four
''' constructors differ only in which typed slot they fill: string, Double, Integer or DateTime. The
''' other slots keep their defaults, such as "" for InputValueString and 0 for the numbers, so the
''' reader must know which slot applies; passing an Integer variable, for example, selects the
''' InputValueIntBool constructor, not the numeric one. The ByRef arguments are only read, and
''' normalWriteRoutine is stored in IsLastValueDifferentFromNewValue, defaulting to True.
''' WebsocketsToIgnore defaults to Nothing rather than an empty list, and no constructor sets
''' DateIsOld, which starts False.
''' </summary>
Public Class clsWriteAction_Input

    Public Sub New(ByRef inputValueNumeric As Double, ByRef inputDate As DateTime, ByRef isFromUDP As Boolean, ByRef dontTrigger As Boolean, Optional ByRef normalWriteRoutine As Boolean = True, Optional websocketsToIgnore As Generic.List(Of WebSockets.Common.WebSocketBase) = Nothing)
        Me.InputValueNumeric = inputValueNumeric
        Me.InputDate = inputDate
        Me.IsFromUDP = isFromUDP
        Me.DontTrigger = dontTrigger
        Me.IsLastValueDifferentFromNewValue = normalWriteRoutine
        Me.WebsocketsToIgnore = websocketsToIgnore
    End Sub
    Public Sub New(ByRef inputValueString As String, ByRef inputDate As DateTime, ByRef isFromUDP As Boolean, ByRef dontTrigger As Boolean, Optional ByRef normalWriteRoutine As Boolean = True, Optional websocketsToIgnore As Generic.List(Of WebSockets.Common.WebSocketBase) = Nothing)
        Me.InputValueString = inputValueString
        Me.InputDate = inputDate
        Me.IsFromUDP = isFromUDP
        Me.DontTrigger = dontTrigger
        Me.IsLastValueDifferentFromNewValue = normalWriteRoutine
        Me.WebsocketsToIgnore = websocketsToIgnore
    End Sub
    Public Sub New(ByRef inputValueIntBool As Integer, ByRef inputDate As DateTime, ByRef isFromUDP As Boolean, ByRef dontTrigger As Boolean, Optional ByRef normalWriteRoutine As Boolean = True, Optional websocketsToIgnore As Generic.List(Of WebSockets.Common.WebSocketBase) = Nothing)
        Me.InputValueIntBool = inputValueIntBool
        Me.InputDate = inputDate
        Me.IsFromUDP = isFromUDP
        Me.DontTrigger = dontTrigger
        Me.IsLastValueDifferentFromNewValue = normalWriteRoutine
        Me.WebsocketsToIgnore = websocketsToIgnore
    End Sub
    Public Sub New(ByRef inputValueDateTime As DateTime, ByRef inputDate As DateTime, ByRef isFromUDP As Boolean, ByRef dontTrigger As Boolean, Optional ByRef normalWriteRoutine As Boolean = True, Optional websocketsToIgnore As Generic.List(Of WebSockets.Common.WebSocketBase) = Nothing)
        Me.InputValueDateTime = inputValueDateTime
        Me.InputDate = inputDate
        Me.IsFromUDP = isFromUDP
        Me.DontTrigger = dontTrigger
        Me.IsLastValueDifferentFromNewValue = normalWriteRoutine
        Me.WebsocketsToIgnore = websocketsToIgnore
    End Sub

    Public Property InputValueString As String = ""
    Public Property InputValueNumeric As Double
    Public Property InputValueIntBool As Integer
    Public Property InputValueDateTime As DateTime
    Public Property InputDate As DateTime
    Public Property IsFromUDP As Boolean
    Public Property DontTrigger As Boolean
    Public Property IsLastValueDifferentFromNewValue As Boolean
    Public Property WebsocketsToIgnore As Generic.List(Of WebSockets.Common.WebSocketBase) = Nothing
    Public Property DateIsOld As Boolean = False
End Class
