' Formula definition with change notification. It holds a name, a description, the formula text,
' state flags and a database ID. Working data such as the calculation type, the referenced names,
' error messages, error colour, a temporary result and the unsaved-changes flag is marked
' XmlIgnore, so XML serialization skips it. It takes part in DevOps change tracking, where it is
' identified by sName and compared on bez, formel and IstAktiv through ShallowCompareHelper. It
' also implements ISavable through HasUnsavedChanges.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports SQLite
Imports SiMon_Classes.IO

Public Class clsFormel
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsFormel)
    Implements ISavable
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))

    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Public field with no change notification, left out of XML output.
    ''' </summary>
    <XmlIgnore>
    Public CalcAssembly As Type
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsFormel).GetIdentifier
        Return sName
    End Function

    ''' <summary>
    ''' Takes only the first value as the new sName. A Nothing or empty array leaves it unchanged.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsFormel).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then
            Exit Sub
        End If
        sName = identifierValues(0)
    End Sub
    Public Function ShallowEquals(other As clsFormel) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsFormel).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsFormel).GetDevOpsSaveType
        Return DevOpsSaveType.Formulas
    End Function

    ''' <summary>
    ''' Public field initialised to an empty collection, so it is never Nothing unless reassigned.
    ''' It is not serialized to XML.
    ''' </summary>
    <XmlIgnore>
    Public UsedDKColl As New ObservableCollection(Of String)

    <XmlIgnore>
    Public Property Fehler As ObservableCollection(Of String)
        Get
            Return m_Fehler
        End Get
        Set(value As ObservableCollection(Of String))
            m_Fehler = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty collection. Assigning a new one through Fehler raises PropertyChanged,
    ''' but adding items raises only the collection's own events.
    ''' </summary>
    Private m_Fehler As New ObservableCollection(Of String)

    <XmlIgnore>
    Public Property FehlerFarbe As String
        Get
            Return m_FehlerFarbe
        End Get
        Set(value As String)
            m_FehlerFarbe = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Starts as the string "0" rather than empty.
    ''' </summary>
    Private m_FehlerFarbe As String = "0"

    Public Property ID As Int64      'ID ist die ID der Datenbank-Abfrage!
        Get
            Return m_ID
        End Get
        Set(value As Int64)
            m_ID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_ID As Int64

    <XmlIgnore>
    Public Property TempErg As String
        Get
            Return m_TempErg
        End Get
        Set(value As String)
            m_TempErg = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_TempErg As String

    Public Property sName As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            m_sName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_sName As String

    <ShallowEqualProperty()>
    Public Property bez As String
        Get
            Return m_bez
        End Get
        Set(value As String)
            m_bez = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_bez As String

    ''' <summary>
    ''' Unlike bez and IstAktiv, formel passes two True arguments to its comparison marker.
    ''' </summary>
    <ShallowEqualProperty(True, True)>
    Public Property formel As String
        Get
            Return m_formel
        End Get
        Set(value As String)
            m_formel = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_formel As String

    ''' <summary>
    ''' This setter raises no PropertyChanged, so bound views are not told when istOnline changes.
    ''' It is also not among the compared properties.
    ''' </summary>
    Public Property istOnline As Int64
        Get
            Return m_istOnline
        End Get
        Set(value As Int64)
            m_istOnline = value
        End Set
    End Property
    Private m_istOnline As Int64

    <ShallowEqualProperty()>
    Public Property IstAktiv As Long
        Get
            Return m_IstAktiv
        End Get
        Set(value As Long)
            m_IstAktiv = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_IstAktiv As Long

    ''' <summary>
    ''' Set through the ISavable contract. It is excluded from XML, so a deserialized formula starts
    ''' with False.
    ''' </summary>
    <XmlIgnore>
    Public Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges
        Get
            Return _HasUnsavedChanges
        End Get
        Set(value As Boolean)
            _HasUnsavedChanges = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _HasUnsavedChanges As Boolean

End Class
