' Holder that pairs the punch-through helper data, set at construction, with init info and a host
' client, which callers assign later.
Imports System.ComponentModel.DataAnnotations
Imports WebSockets.Common
Imports WebSockets.Common.Punchthrough


Public Class clsActivePunchThrough
    Property PunchThroughInfo As clsPunchThroughHelper
    Property WSInitInfo As clsWSInitInfo
    Property PunchClient As clsWSHostClient
    Sub New(mPunchThroughInfo As clsPunchThroughHelper)
        Me.PunchThroughInfo = mPunchThroughInfo
    End Sub
End Class
