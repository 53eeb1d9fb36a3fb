''' <summary>
''' Represents a log item for the *Web* *Socket* *Host*.
''' </summary>
Public Class HostLoggingItem

    Public ReadOnly Property System As String
    Public ReadOnly Property Message As String = ""
    Public ReadOnly Property [Error] As Exception
    ''' <summary>
    ''' Falls back to Message when the item is not an error, or when it was flagged as an error
    ''' through the message constructor without an exception. An error flag alone therefore never
    ''' hides the text.
    ''' </summary>
    Public ReadOnly Property DisplayMessage As String
        Get
            If Not IsError Then Return Message
            If [Error] Is Nothing Then Return Message
            Return [Error].ToString()
        End Get
    End Property
    Public ReadOnly Property IsError As Boolean
    Public ReadOnly Property Timestamp As Date

    Public Sub New(system As String, message As String, timestamp As Date, Optional isError As Boolean = False)
        Me.System = system
        Me.Message = message
        Me.Timestamp = timestamp
        Me.IsError = isError
    End Sub

    ''' <summary>
    ''' Error items built here keep Message at its empty-string default, so DisplayMessage shows the
    ''' exception's full ToString text instead.
    ''' </summary>
    Public Sub New(system As String, exception As Exception, timestamp As Date)
        Me.System = system
        [Error] = exception
        Me.Timestamp = timestamp
        IsError = True
    End Sub
End Class
