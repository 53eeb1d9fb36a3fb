Imports System.Net
Imports WebSockets.Server

''' <summary>
''' Holds information for the webserver
''' </summary>
Public Class WebserverInformation
    Public Property Server As WebServer

    ''' <summary>
    ''' Initializes a new webserverinformation
    ''' </summary>
    Public Sub New()
        ' By default the server listens on all IPv4 addresses at port 80 until other values
        ' are assigned.
        Me.IP = IPAddress.Any
        Me.Port = 80
    End Sub

    Public Property IP As IPAddress
    Public Property Port As Integer
End Class
