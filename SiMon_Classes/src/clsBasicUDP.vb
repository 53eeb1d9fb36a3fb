' Describes one UDP channel. It has persisted settings (IP, Port, Crypt, Aktiv, reference names)
' and runtime members excluded from XML: reader threads, clients, a string queue, a timer and
' resolved clsDataKonfig objects. All of those runtime members are created or filled by code
' outside this class. The refsName setter keeps RefstringList in step by splitting the text on
' "|". Settable properties other than Running raise PropertyChanged through NotifyPropertyChanged.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.Threading
Imports System.Net.Sockets
Imports System.Linq
Imports System.Xml.Serialization

Public Class clsBasicUDP
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsBasicUDP)
    Implements IInputOutput

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    <XmlIgnore> Public MyReadThreads As New ObservableCollection(Of Thread)
    ''' <summary>
    ''' BlockingCollection is a thread-safe queue, so reader threads can add strings while another
    ''' thread takes them.
    ''' </summary>
    <XmlIgnore> Public Puffer As New BlockingCollection(Of String)
    <XmlIgnore> Public PufferTimer As System.Timers.Timer
    <XmlIgnore> Public MyClients As New ObservableCollection(Of UdpClient)
    <XmlIgnore> Public MainDK As clsDataKonfig
    Private m_Running As Boolean = True

    Public Property Running As Boolean
        Get
            Return m_Running
        End Get
        Set(value As Boolean)
            m_Running = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the limited broadcast address.
    ''' </summary>
    Private m_IP As String = "255.255.255.255"
    <ShallowEqualProperty(True, False)>
    Public Property IP As String
        Get
            Return m_IP
        End Get
        Set
            m_IP = Value
            NotifyPropertyChanged("IP")
        End Set
    End Property

    ''' <summary>
    ''' The string "18980" is converted once when the object is created, giving the default port
    ''' 18980.
    ''' </summary>
    Private m_Port As Long = CType("18980", Long)
    <ShallowEqualProperty(True, False)>
    Public Property Port As Long
        Get
            Return m_Port
        End Get
        Set
            m_Port = Value
            NotifyPropertyChanged("Port")
        End Set
    End Property

    Private m_ID As Long
    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set
            m_ID = Value
            NotifyPropertyChanged("ID")
        End Set
    End Property

    Private m_sName As String
    Public Property sName As String
        Get
            Return m_sName
        End Get
        Set
            m_sName = Value
            NotifyPropertyChanged("sName")
        End Set
    End Property

    Private m_refsName As String
    <ShallowEqualProperty(True, False)>
    Public Property refsName As String
        Get
            Return m_refsName
        End Get
        Set
            m_refsName = Value

            ' Example: "A|B||C" gives the list A, B, C, since empty entries are removed. "A" alone
            ' gives a one-item list, and so does an empty string. Assigning Nothing throws at
            ' Contains because nothing checks for it first.
            If m_refsName.Contains("|") Then
                ' This branch replaces the list instance, while the Else branch clears and reuses
                ' the existing one. Any code holding the old reference keeps the old list only in
                ' the first case.
                RefstringList = m_refsName.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries).ToList
            Else
                RefstringList.Clear()
                RefstringList.Add(m_refsName)
            End If

            NotifyPropertyChanged("refsName")
        End Set

    End Property
    ''' <summary>
    ''' Field initializers run in the constructor before any property setter, so this list exists by
    ''' the time a deserializer assigns refsName.
    ''' </summary>
    <XmlIgnore> Public RefstringList As New List(Of String)

    <XmlIgnore> Public RefList As New List(Of clsDataKonfig)

    Private m_Crypt As Integer
    <ShallowEqualProperty(True, False)>
    Public Property Crypt As Integer
        Get
            Return m_Crypt
        End Get
        Set
            m_Crypt = Value
            NotifyPropertyChanged("Crypt")
        End Set
    End Property

    ''' <summary>
    ''' Integer flag that starts at 1.
    ''' </summary>
    Private m_Aktiv As Integer = 1

    <ShallowEqualProperty(True, False)>
    Public Property Aktiv As Integer
        Get
            Return m_Aktiv
        End Get
        Set(value As Integer)
            m_Aktiv = value
            NotifyPropertyChanged("Aktiv")
        End Set
    End Property

    ''' <summary>
    ''' With no name passed, the event argument carries Nothing, which INotifyPropertyChanged
    ''' listeners treat as "all properties changed".
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional ByVal info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsBasicUDP).GetIdentifier
        Return sName
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsBasicUDP).SetIdentifier
        ' A Nothing or empty array is ignored; only the first value is used as the name.
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        sName = identifierValues(0)
    End Sub

    Public Function ShallowEquals(other As clsBasicUDP) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsBasicUDP).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsBasicUDP).GetDevOpsSaveType
        Return DevOpsSaveType.BasicUDP
    End Function
End Class
