Imports System.ComponentModel

''' <summary>
''' Plain pair of 64-bit values with no change notification, unlike clsUserSchema.
''' </summary>
Public Class clsIDs
    Public Property ID As long
    Public Property refID As long
End Class

Public Class clsJavaS
    Public Property ID As long
    Public Property Name As String
End Class

''' <summary>
''' Each setter stores the value and then raises PropertyChanged, even when the new value equals the
''' old one, so bound listeners see every assignment.
''' </summary>
Public Class clsUserSchema
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A Nothing name follows the INotifyPropertyChanged convention that all properties changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional ByVal info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Int64 and long name the same 64-bit type, so ID matches the other numeric properties.
    ''' </summary>
    Private m_ID As Int64
    Public Property ID() As Int64
        Get
            Return m_ID
        End Get
        Set(ByVal value As Int64)
            m_ID = value
            ' The string must match the property name exactly for bindings to pick up the change.
            NotifyPropertyChanged("ID")
        End Set
    End Property

    Private m_userID As long
    Public Property userID As long
        Get
            Return m_userID
        End Get
        Set(ByVal value As long)
            m_userID = value
            NotifyPropertyChanged("userID")
        End Set
    End Property

    Private m_schemaID As long
    Public Property schemaID As long
        Get
            Return m_schemaID
        End Get
        Set(ByVal value As long)
            m_schemaID = value
            NotifyPropertyChanged("schemaID")
        End Set
    End Property

    Private m_istOnline As long
    ''' <summary>
    ''' Stored as a 64-bit number, not a Boolean; no setter limits it to 0 or 1.
    ''' </summary>
    Public Property istOnline As long
        Get
            Return m_istOnline
        End Get
        Set(ByVal value As long)
            m_istOnline = value
            NotifyPropertyChanged("istOnline")
        End Set
    End Property
End Class

Public Class clsMobileAppView
    Public Property Name As String
    Public Property ControlName As String
    ''' <summary>
    ''' Holds a Type object describing the control, not a control instance.
    ''' </summary>
    Public Property ControlType As Type

    Private _dataKonfigString As String
    Public Property DataKonfigString As String
        Get
            Return _dataKonfigString
        End Get
        Set(ByVal value As String)
            ' The field is assigned before the split, so setting Nothing leaves the field Nothing
            ' while DataKonfigs keeps its previous list.
            _dataKonfigString = value
            ' Each set replaces the list; empty segments are dropped, so "A;;B;" gives A and B.
            ' Setting Nothing throws here.
            DataKonfigs = _dataKonfigString.Split({";"}, StringSplitOptions.RemoveEmptyEntries).ToList
        End Set
    End Property
    ''' <summary>
    ''' Public field; changes made to it directly are not written back to DataKonfigString.
    ''' </summary>
    Public DataKonfigs As New List(Of String)

    Private _savedView As Object

    ''' <summary>
    ''' Accepts any object, including Nothing, with no checks or change notification.
    ''' </summary>
    Public Property SavedView As Object
        Get
            Return _savedView
        End Get
        Set(ByVal value As Object)
            _savedView = value
        End Set
    End Property
End Class
