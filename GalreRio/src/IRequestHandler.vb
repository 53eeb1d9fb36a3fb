''' <summary>
''' Base for request interfaces, giving each one a StatusMessage text event.
''' </summary>
Public Interface IRequestHandler
    Event StatusMessage(sender As Object, message As String)
End Interface
