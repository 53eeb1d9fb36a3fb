' Shared base for a connector's read and write mappings, holding a host reference, a source name,
' a new name and an active flag. Each setter raises PropertyChanged with its property's name. The
' linked RefDK object is excluded from XML serialization, so only the string fields, ID and flag
' are written.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Public MustInherit Class clsHostWebsocketReadWriteBase
    Implements INotifyPropertyChanged


#Region "I notify property changed"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
#End Region ' "I notify property changed"

#Region "Constructor"
    ''' <summary>
    ''' Protected so that only the derived read or write classes can be created, while serializers
    ''' of those classes still find a parameterless constructor.
    ''' </summary>
    Protected Sub New()

    End Sub
#End Region

#Region "Properties"

    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(value As Long)
            _ID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _ID As Long

    Public Property refHost As String
        Get
            Return _refHost
        End Get
        Set(value As String)
            _refHost = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _refHost As String

    Public Property refDKSName As String
        Get
            Return _refDKSName
        End Get
        Set(value As String)
            _refDKSName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _refDKSName As String

    Public Property DKNewName As String
        Get
            Return _DKNewName
        End Get
        Set(value As String)
            _DKNewName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _DKNewName As String

    Public Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Active As Boolean

    ''' <summary>
    ''' A public field rather than a property, so assigning it raises no PropertyChanged; it stays
    ''' Nothing until set.
    ''' </summary>
    <XmlIgnore>
    Public RefDK As clsDataKonfig = Nothing
#End Region ' Properties

End Class
