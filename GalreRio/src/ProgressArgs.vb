''' <summary>
''' Immutable progress record that is built only through the InfoMessage and ErrorMessage factories.
''' Each factory picks the Info or Error type and stamps the local time at creation.
''' </summary>
Public Class ProgressArgs
    Public ReadOnly Property Type As ProgressType
    Public ReadOnly Property Message As String
    Public ReadOnly Property [Error] As Exception
    Public ReadOnly Property Timestamp As DateTime

    ''' <summary>
    ''' Info records leave Error as Nothing.
    ''' </summary>
    Private Sub New(messageText As String)
        Me.Message = messageText
        Me.Type = ProgressType.Info
        Me.Timestamp = DateTime.Now
    End Sub

    Private Sub New(ByVal errorValue As Exception, Optional messageText As String = "")
        Me.Error = errorValue
        Me.Message = messageText
        Me.Type = ProgressType.Error
        Me.Timestamp = DateTime.Now
    End Sub

    Public Shared Function InfoMessage(message As String) As ProgressArgs
        Return New ProgressArgs(message)
    End Function

    ''' <summary>
    ''' Message defaults to an empty string, so an error record may carry only the exception.
    ''' </summary>
    Public Shared Function ErrorMessage(ByVal [error] As Exception, Optional message As String = "") As ProgressArgs
        Return New ProgressArgs([error], message)
    End Function
End Class
