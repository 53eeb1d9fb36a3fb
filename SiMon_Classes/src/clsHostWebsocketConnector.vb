' Describes one websocket connector of the host: its name, target, port, channel, network and
' routing flags, plus the read and write mappings it carries. Every property setter raises
' PropertyChanged with that property's own name, so bound views refresh. The IsReadAny,
' IsWriteAny, IsReadAll and IsWriteAll helpers look only at active mappings, and a mapping with
' the wildcard in both names stands for all. The name doubles as the IDevOpsChangeable identifier,
' and properties marked ShallowEqualProperty feed the shallow comparison.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports OneOf
Public Class clsHostWebsocketConnector
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsHostWebsocketConnector)

    ''' <summary>
    ''' Marks a read or write entry as covering every name when it appears in both refDKSName and
    ''' DKNewName.
    ''' </summary>
    Private Const WildcardCharacter As String = "*"

#Region "I notify property changed"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName fills info with the calling property's name, so the setters pass no
    ''' argument.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#End Region ' "I notify property changed"

#Region "Constructor"

    ' To be able to serialize into xml
    Public Sub New()
    End Sub

#End Region 'Constructor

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

    <ShallowEqualProperty(True)>
    Public Property sName As String
        Get
            Return _sName
        End Get
        Set(value As String)
            _sName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _sName As String

    <ShallowEqualProperty(True)>
    Public Property Target As String
        Get
            Return _Target
        End Get
        Set(value As String)
            _Target = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Target As String

    <ShallowEqualProperty(True)>
    Public Property IsRemoteConnection As Boolean
        Get
            Return _IsRemoteConnection
        End Get
        Set(value As Boolean)
            _IsRemoteConnection = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _IsRemoteConnection As Boolean

    <ShallowEqualProperty(True)>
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

    <ShallowEqualProperty(True)>
    Public Property Port As Integer
        Get
            Return _Port
        End Get
        Set(value As Integer)
            _Port = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Port As Integer

    <ShallowEqualProperty(True)>
    Public Property Channel As String
        Get
            Return _Channel
        End Get
        Set(value As String)
            _Channel = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Channel As String

    <ShallowEqualProperty(True)>
    Public Property Network As String
        Get
            Return _Network
        End Get
        Set(value As String)
            _Network = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Network As String

    <ShallowEqualProperty(True)>
    Public Property ForceRouter As Boolean
        Get
            Return _ForceRouter
        End Get
        Set(value As Boolean)
            _ForceRouter = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _ForceRouter As Boolean

#Region "Reads / Writes"

    <ShallowEqualProperty(True)>
    Public Property Reads As ObservableCollection(Of clsHostWebsocketRead)
        Get
            Return _Reads
        End Get
        Set(value As ObservableCollection(Of clsHostWebsocketRead))
            ' Replacing the whole collection raises PropertyChanged for Reads. Adding or removing
            ' items raises only the collection's own CollectionChanged.
            _Reads = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty collection, so a new connector reports no reads instead of failing. The
    ''' property can still be set to Nothing, and IsReadAny handles that case.
    ''' </summary>
    Private _Reads As New ObservableCollection(Of clsHostWebsocketRead)

    <ShallowEqualProperty(True)>
    Public Property Writes As ObservableCollection(Of clsHostWebsocketWrite)
        Get
            Return _Writes
        End Get
        Set(value As ObservableCollection(Of clsHostWebsocketWrite))
            _Writes = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _Writes As New ObservableCollection(Of clsHostWebsocketWrite)

    ''' <summary>
    ''' True only when an active read has '*' as both refDKSName and DKNewName. For example, an
    ''' inactive '*'/'*' entry next to an active 'A'/'B' entry passes IsReadAny but still yields
    ''' False here.
    ''' </summary>
    Public Function IsReadAll() As Boolean
        If Not IsReadAny() Then Return False

        Dim read = Reads.FirstOrDefault(Function(x) x.refDKSName = WildcardCharacter AndAlso
                                             x.DKNewName = WildcardCharacter AndAlso
                                             x.Active)
        Return read IsNot Nothing
    End Function

    ''' <summary>
    ''' Mirrors IsReadAll for the Writes list.
    ''' </summary>
    Public Function IsWriteAll() As Boolean
        If Not IsWriteAny() Then Return False

        Dim write = Writes.FirstOrDefault(Function(x) x.refDKSName = WildcardCharacter AndAlso
                                                      x.DKNewName = WildcardCharacter AndAlso
                                                      x.Active)
        Return write IsNot Nothing
    End Function

    ''' <summary>
    ''' False for a null list, an empty list or a list whose entries are all inactive; a single
    ''' active entry is enough for True.
    ''' </summary>
    Public Function IsReadAny() As Boolean
        If Reads Is Nothing Then Return False

        If Not Reads.Where(Function(x) x.Active).Any Then Return False

        Return True
    End Function

    Public Function IsWriteAny() As Boolean
        If Writes Is Nothing Then Return False

        If Not Writes.Where(Function(x) x.Active).Any Then Return False

        Return True
    End Function
#End Region

#End Region ' Properties

#Region "IDevOpsChangeable implementation"
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsHostWebsocketConnector).GetIdentifier
        Return sName
    End Function

    ''' <summary>
    ''' Only the first value is used as the new name. Null or empty input leaves sName unchanged,
    ''' and any further values are ignored.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues As String()) Implements IDevOpsChangeable(Of clsHostWebsocketConnector).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Exit Sub
        sName = identifierValues(0)
    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsHostWebsocketConnector).GetDevOpsSaveType
        Return DevOpsSaveType.HostWebSocketConnector
    End Function

    ''' <summary>
    ''' Delegates to ShallowCompareHelper, which returns either True or details of the first
    ''' property value found unequal.
    ''' </summary>
    Public Function ShallowEquals(other As clsHostWebsocketConnector) As Global.OneOf.OneOf(Of Global.OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsHostWebsocketConnector).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function
#End Region

End Class
