''' <summary>
''' Serializable carrier of three strings w, d and r. clsValueSend_v4 adds the byte-array properties
''' bw, bd and br, and clsValueSend_v5 adds the MigType integer array on top of that.
''' </summary>
<Serializable()>
Public Class clsValueSend
    Public Property w As String
    Public Property d As String
    Public Property r As String
End Class

<Serializable()>
Public Class clsValueSend_v4
    Inherits clsValueSend
    Public Property bw As Byte()
    Public Property bd As Byte()
    Public Property br As Byte()
End Class

<Serializable()>
Public Class clsValueSend_v5
    Inherits clsValueSend_v4
    Public Property MigType As Integer()
End Class
