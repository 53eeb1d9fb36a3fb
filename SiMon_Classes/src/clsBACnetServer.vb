' Holds three BACnet configuration records: a property served by this side, a property read from a
' remote device, and the transport settings. Each implements IDevOpsChangeable. Through that
' interface, each record supplies an identifier string and a save-type category, and hands
' comparison to ShallowCompareHelper.AreShallowEqual. That comparison returns either True or an
' UnequalPropertyValueInfo describing the difference. The live clsDataKonfig link (myDK) is kept
' out of XML serialization, so only its name in refDK is persisted.
Option Explicit On
Option Strict On

Imports CommunityToolkit.Mvvm.ComponentModel
Imports Newtonsoft.Json
Imports System.Xml.Serialization

Public Class clsBACnetServerProperty
    Inherits ObservableObject
    Implements IDevOpsChangeable(Of clsBACnetServerProperty)

    ''' <summary>
    ''' Excluded from both XML and JSON, so after loading this is Nothing until other code links it
    ''' again through refDK.
    ''' </summary>
    <XmlIgnore, JsonIgnore> Public Property myDK As clsDataKonfig

    Private _Key As String
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
            ' Key is the only member of this class that raises a change notification; setting the
            ' auto-properties refDK, instance or ObjectType notifies no listener.
            OnPropertyChanged("Key")
        End Set
    End Property

    Public Property refDK As String

    Public Property instance As String

    Public Property ObjectType As Integer

    ''' <summary>
    ''' Joins refDK and instance with the separator "#~#~#", e.g. refDK "Room1" and instance "3"
    ''' give "Room1#~#~#3". If either is Nothing, that part becomes empty.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsBACnetServerProperty).GetIdentifier
        Return $"{refDK}#~#~#{instance}"
    End Function

    ''' <summary>
    ''' The body is empty, so calling this leaves refDK and instance unchanged whatever values are
    ''' passed.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsBACnetServerProperty).SetIdentifier

    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsBACnetServerProperty).GetDevOpsSaveType
        Return DevOpsSaveType.BACNetServerProperty
    End Function

    Public Function ShallowEquals(other As clsBACnetServerProperty) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsBACnetServerProperty).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function
End Class

''' <summary>
''' Unlike the server property, this record also carries ip, interval, device and rw, and all of
''' these take part in the attribute-marked comparison. Only myDK raises a change notification.
''' </summary>
Public Class clsBACnetProperty
    Inherits ObservableObject
    Implements IDevOpsChangeable(Of clsBACnetProperty)

    Private _myDK As clsDataKonfig
    <XmlIgnore> Public Property myDK As clsDataKonfig
        Get
            Return _myDK
        End Get
        Set(ByVal value As clsDataKonfig)
            _myDK = value
            OnPropertyChanged("myDK")
        End Set
    End Property
    Private _subKey As String
    ''' <summary>
    ''' subKey is kept out of XML and has no ShallowEqualProperty attribute, unlike the persisted
    ''' fields below.
    ''' </summary>
    <XmlIgnore>
    Public Property subKey As String
        Get
            Return _subKey
        End Get
        Set(value As String)
            _subKey = value
        End Set
    End Property

    <ShallowEqualProperty(True, False)>
    Property refDK As String
    <ShallowEqualProperty(True, False)>
    Property ip As String

    Private _instance As String
    <ShallowEqualProperty(True, False)>
    Property instance As String
        Get
            Return _instance
        End Get
        Set(ByVal value As String)
            _instance = value
        End Set
    End Property
    <ShallowEqualProperty(True, False)>
    Property interval As Integer
    <ShallowEqualProperty(True, False)>
    Property device As String
    <ShallowEqualProperty(True, False)>
    Property rw As Integer

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsBACnetProperty).GetIdentifier
        ' Uses the same "#~#~#" format as clsBACnetServerProperty, so both kinds can produce equal
        ' strings; GetDevOpsSaveType is what tells them apart.
        Return $"{refDK}#~#~#{instance}"
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsBACnetProperty).SetIdentifier

    End Sub

    Public Function ShallowEquals(other As clsBACnetProperty) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsBACnetProperty).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsBACnetProperty).GetDevOpsSaveType
        Return DevOpsSaveType.BACNetProperty
    End Function
End Class

''' <summary>
''' Does not inherit ObservableObject, so changes to its settings raise no notifications.
''' </summary>
Public Class clsBACnetTransport
    Implements IDevOpsChangeable(Of clsBACnetTransport)
    Implements IInputOutput

    Private _sname As String
    Public Property sname() As String
        Get
            Return _sname
        End Get
        Set(ByVal value As String)
            _sname = value
        End Set
    End Property

    <ShallowEqualProperty(True, False)>
    Public Property TransportTyp() As BACNetTransportType = BACNetTransportType.UDP
    ''' <summary>
    ''' 47808 is the standard BACnet/IP UDP port.
    ''' </summary>
    <ShallowEqualProperty(True, False)>
    Public Property port As Integer = 47808
    <ShallowEqualProperty(True, False)>
    Public Property localIP As String = ""
    <ShallowEqualProperty(True, False)>
    Public Property BBMD As String = ""

    ''' <summary>
    ''' The identifier is the name alone, so two transports with the same sname are
    ''' indistinguishable by identifier.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsBACnetTransport).GetIdentifier
        Return sname
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsBACnetTransport).SetIdentifier
        ' A Nothing or empty array is ignored, and any values after the first are dropped.
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        sname = identifierValues(0)
    End Sub

    Public Function ShallowEquals(other As clsBACnetTransport) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsBACnetTransport).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsBACnetTransport).GetDevOpsSaveType
        Return DevOpsSaveType.BACNetTransport
    End Function
End Class
