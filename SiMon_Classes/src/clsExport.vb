' Export definitions with change notification for binding. clsExport holds an export's file type,
' kind, template, range bounds, path and file name, plus a collection of clsExportDataKonfigs
' entries. It takes part in DevOps change tracking: it is identified by sName, and properties
' marked ShallowEqualProperty are handed to ShallowCompareHelper for comparison.
' clsExportDataKonfigs is a small notifying record with an ID, a name and a string reference to an
' export.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports SiMon_Classes.IO
Imports SQLite

Public Class clsExport
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsExport)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Every setter calls this without a name, so the event carries a Nothing property name, which
    ''' INotifyPropertyChanged listeners take to mean any property may have changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' ID and sName carry no ShallowEqualProperty marker, unlike the data properties compared in
    ''' ShallowEquals.
    ''' </summary>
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

    <ShallowEqualProperty()>
    Public Property DateiTyp As String
        Get
            Return m_DateiTyp
        End Get
        Set(value As String)
            m_DateiTyp = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_DateiTyp As String = ""

    <ShallowEqualProperty()>
    Public Property Typ As enumExportTyp
        Get
            Return m_Typ
        End Get
        Set(value As enumExportTyp)
            m_Typ = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_Typ As enumExportTyp

    <ShallowEqualProperty()>
    Public Property Vorlage As String
        Get
            Return m_Vorlage
        End Get
        Set(value As String)
            m_Vorlage = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other string fields, this one has no "" default, so Vorlage is Nothing until it
    ''' is set.
    ''' </summary>
    Private m_Vorlage As String

    ''' <summary>
    ''' The identifier is the name, not the database ID, so renaming an export changes its identity
    ''' for DevOps matching.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsExport).GetIdentifier
        Return sName
    End Function

    ''' <summary>
    ''' Uses only the first value and ignores any extras. A Nothing or empty array leaves sName
    ''' unchanged.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsExport).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then
            Exit Sub
        End If
        sName = identifierValues(0)
    End Sub
    ''' <summary>
    ''' Yields OneOf.Types.True when the marked properties match; otherwise it yields an
    ''' UnequalPropertyValueInfo describing the difference.
    ''' </summary>
    Public Function ShallowEquals(other As clsExport) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsExport).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsExport).GetDevOpsSaveType
        Return DevOpsSaveType.Exports
    End Function

    Public Property sName As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            m_sName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_sName As String = ""

    <ShallowEqualProperty()>
    Public Property von As String
        Get
            Return m_von
        End Get
        Set(value As String)
            m_von = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_von As String = ""

    <ShallowEqualProperty()>
    Public Property bis As String
        Get
            Return m_bis
        End Get
        Set(value As String)
            m_bis = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_bis As String = ""

    <ShallowEqualProperty()>
    Public Property singleFile As Int64
        Get
            Return m_singleFile
        End Get
        Set(value As Int64)
            m_singleFile = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_singleFile As Int64

    <ShallowEqualProperty()>
    Public Property pfad As String
        Get
            Return m_pfad
        End Get
        Set(value As String)
            m_pfad = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_pfad As String = ""

    <ShallowEqualProperty()>
    Public Property filename As String
        Get
            Return m_filename
        End Get
        Set(value As String)
            m_filename = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_filename As String = ""

    ''' <summary>
    ''' This is a public field, not a property, so replacing the whole collection raises no
    ''' PropertyChanged. Adding or removing items still raises the collection's own change events.
    ''' </summary>
    Public TargetDataKonfigs As New ObjectModel.ObservableCollection(Of clsExportDataKonfigs)

End Class
''' <summary>
''' Same notify-on-set pattern as clsExport, but with no DevOps interface and no comparison markers.
''' </summary>
Public Class clsExportDataKonfigs
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Sub New()
    End Sub

    Public Property ID As Int64
        Get
            Return m_ID
        End Get
        Set(value As Int64)
            m_ID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_ID As Int64

    Public Property sName As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            m_sName = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' sName and refExport have no defaults and start as Nothing.
    ''' </summary>
    Private m_sName As String

    Public Property refExport As String
        Get
            Return m_refExport
        End Get
        Set(value As String)
            m_refExport = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_refExport As String
End Class
