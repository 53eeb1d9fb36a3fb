' A label and data string pair that XmlSerializer writes as two elements; the empty constructor
' lets the serializer create instances.
Imports System.Xml.Serialization

Public Class WebsocketDataContainer
    <XmlElement>
    Public Property Label As String

    <XmlElement>
    Public Property Data As String
    Public Sub New(label As String, data As String)
        Me.Label = label
        Me.Data = data
    End Sub

    Public Sub New()

    End Sub

End Class
