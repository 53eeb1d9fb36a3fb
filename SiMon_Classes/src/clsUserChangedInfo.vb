' Records which user changed which property. The time is taken from the local clock when the
' object is constructed and cannot be changed afterwards, while UserName and ChangedProperty stay
' writable; ChangedProperty is empty text when it is not given.
Imports SiMon_Classes.CSharp
Imports System.ComponentModel

Public Class clsUserChangedInfo
    Private _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _ChangedProperty As String
    Public Property ChangedProperty() As String
        Get
            Return _ChangedProperty
        End Get
        Set(ByVal value As String)
            _ChangedProperty = value
        End Set
    End Property

    Private _TimeStamp As Date
    Public ReadOnly Property TimeStamp() As Date
        Get
            Return _TimeStamp
        End Get
    End Property

    Public Sub New(userName As String, Optional changedProperty As String = "")
        Me._TimeStamp = Date.Now
        Me.UserName = userName
        Me.ChangedProperty = changedProperty
    End Sub

End Class
