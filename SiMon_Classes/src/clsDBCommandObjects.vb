' Groups a database connection, command and reader together with per-object release flags, and
' lets a holder hand each object back through a caller-supplied release delegate. The base class
' only stores state; the derived holder carries the release logic.
Imports System.Data.Common

Public Class clsDBCommandHolder
    Inherits clsDBCommandObjects
    Sub New(_releaseFuncConnection As DelegateReleaseDBConnection,
                     _releaseFuncCommand As DelegateReleaseDBCommand,
                     _releaseFuncReader As DelegateReleaseDBDataReader)
        Me.ReleaseFuncConnection = _releaseFuncConnection
        Me.ReleaseFuncCommand = _releaseFuncCommand
        Me.ReleaseFuncReader = _releaseFuncReader
    End Sub
    Private Property ReleaseFuncConnection As DelegateReleaseDBConnection = Nothing
    Private Property ReleaseFuncCommand As DelegateReleaseDBCommand = Nothing
    Private Property ReleaseFuncReader As DelegateReleaseDBDataReader = Nothing

    ''' <summary>
    ''' Passes the current Connection, Command and Reader to their delegates in that order, and
    ''' skips any delegate given as Nothing. The Release flags are not read here, and the properties
    ''' are not cleared, so a delegate may receive Nothing and a second call repeats every release.
    ''' </summary>
    Public Sub ReleaseObjects()
        Me.ReleaseFuncConnection?.Invoke(Me.Connection)
        Me.ReleaseFuncCommand?.Invoke(Me.Command)
        Me.ReleaseFuncReader?.Invoke(Me.Reader)
    End Sub
End Class
Public Class clsDBCommandObjects
    Public Property Connection As DbConnection = Nothing
    ''' <summary>
    ''' The three Release flags default to True. They are stored for code outside this class to
    ''' read.
    ''' </summary>
    Public Property ReleaseConnection As Boolean = True
    Public Property Command As DbCommand = Nothing
    Public Property ReleaseCommand As Boolean = True
    Public Property Reader As DbDataReader = Nothing
    Public Property ReleaseReader As Boolean = True

End Class
