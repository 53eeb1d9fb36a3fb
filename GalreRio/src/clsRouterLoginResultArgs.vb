''' <summary>
''' Holds the outcome of a router login; a successful result must carry a socket or the constructor
''' throws ArgumentNullException, while a failed one may omit it.
''' </summary>
Public Class clsRouterLoginResultArgs

    Public ReadOnly Property WasSuccessful As Boolean
    Public ReadOnly Property ResultingSocket As IWebsocket

    Public Sub New(wasSuccessful As Boolean, Optional resultingSocket As IWebsocket = Nothing)
        Me._WasSuccessful = wasSuccessful
        Me._ResultingSocket = resultingSocket
        If wasSuccessful AndAlso resultingSocket Is Nothing Then Throw New ArgumentNullException(NameOf(resultingSocket))
    End Sub

End Class
