' Describes one image used in SiMon visualisations: a relative path resolved under the
' machine-wide application data folder, the original name, a description, the raw image bytes and
' UI-only state such as the loaded image and its dimensions. Setters of the UI-facing properties
' raise PropertyChanged, while ID, pfad, Orgname, Binary and istOnline change silently. For change
' tracking the record identifies itself by Orgname and passes shallow comparison to
' ShallowCompareHelper. clsBilderBinary is a separate SQLite row type holding image bytes with a
' host name and Orgname.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SiMon.DesignerLib

''' <summary>
''' Container Variable für SiMon - Bilder innerhalb von visualisierungen
''' </summary>
''' <remarks>
''' Als binary werden die Bildinformationen gespeichert - kann später auch von Neural - Netz wiederverwendet werden.
''' </remarks>
Public Class clsBilder
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsBilder)
    Implements ISavable

    Public Const myProgramDataSubDir As String = "SIMON"

    ''' <summary>
    ''' XmlIgnore keeps this runtime object out of XML; the read-only realpfad and dateiname are
    ''' skipped by XmlSerializer as well.
    ''' </summary>
    <XmlIgnore>
    Public Property LoadedImage As Object
        Get
            Return m_LoadedImage
        End Get
        Set(value As Object)
            m_LoadedImage = value
            NotifyPropertyChanged("LoadedImage")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler _
    Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Calling it without a name sends Nothing as the property name, which bindings treat as all
    ''' properties changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    <XmlIgnore>
    Public Property Dimensions As String
        Get
            Return m_Dimensions
        End Get
        Set(value As String)
            m_Dimensions = value
            NotifyPropertyChanged("Dimensions")
        End Set
    End Property
    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set(value As Long)
            m_ID = value
        End Set
    End Property
    Public Property pfad As String
        Get
            Return m_pfad
        End Get
        Set(value As String)
            m_pfad = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt from m_pfad on every read, so it follows pfad at once but raises no change
    ''' notification; with the empty default it ends right after the SIMON segment and its
    ''' separator.
    ''' </summary>
    Public ReadOnly Property realpfad As String
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\\" & myProgramDataSubDir & "\\" & m_pfad
        End Get
    End Property

    ''' <summary>
    ''' GetFileName keeps the part after the last separator, e.g. a pfad of "bilder\logo.png" gives
    ''' "logo.png"; the empty default gives an empty string.
    ''' </summary>
    Public ReadOnly Property dateiname As String
        Get
            Return Path.GetFileName(m_pfad)
        End Get
    End Property

    Public Property Orgname As String
        Get
            Return m_Orgname
        End Get
        Set(value As String)
            m_Orgname = value

        End Set
    End Property

    ''' <summary>
    ''' Bez and BinaryUpdate are the only properties in this class carrying ShallowEqualProperty.
    ''' </summary>
    <ShallowEqualProperty(True, False)>
    Public Property Bez As String
        Get
            Return m_Bez
        End Get
        Set(value As String)
            m_Bez = value
            NotifyPropertyChanged("Bez")
        End Set
    End Property
    Public Property Binary As Byte()
        Get
            Return m_Binary
        End Get
        Set(value As Byte())
            m_Binary = value
        End Set
    End Property

    <XmlIgnore>
    <ShallowEqualProperty(True, False)>
    Public Property BinaryUpdate As Boolean
        Get
            Return m_BinaryUpdate
        End Get
        Set(value As Boolean)
            m_BinaryUpdate = value
            NotifyPropertyChanged("BinaryUpdate")
        End Set
    End Property
    Public Property istOnline As Long
        Get
            Return m_istOnline
        End Get
        Set(value As Long)
            m_istOnline = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML, so a saved record never carries its own dirty flag.
    ''' </summary>
    <XmlIgnore>
    Public Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges
        Get
            Return _HasUnsavedChanges
        End Get
        Set(value As Boolean)
            _HasUnsavedChanges = value
            NotifyPropertyChanged("HasUnsavedChanges")
        End Set
    End Property


    Private m_LoadedImage As Object
    Private m_Dimensions As String
    Private m_ID As Long
    Private m_pfad As String = ""
    Private m_Orgname As String
    Private m_Bez As String
    Private m_Binary As Byte()
    Private m_BinaryUpdate As Boolean
    Private _HasUnsavedChanges As Boolean
    Private m_istOnline As Long

    ''' <summary>
    ''' Interpolation turns a Nothing Orgname into an empty string, so the identifier is never
    ''' Nothing.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsBilder).GetIdentifier
        Return $"{Orgname}"
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsBilder).SetIdentifier

    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsBilder).GetDevOpsSaveType
        Return DevOpsSaveType.Images
    End Function

    Public Function ShallowEquals(other As clsBilder) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsBilder).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function


End Class


''' <summary>
''' The AutoIncrement primary key lets SQLite assign ID on insert.
''' </summary>
Public Class clsBilderBinary
    <SQLite.PrimaryKey>
    <SQLite.AutoIncrement>
    Public Property ID As Integer
    Public Property BinaryValue As Byte()
    Public Property HostName As String
    Public Property Orgname As String
End Class
