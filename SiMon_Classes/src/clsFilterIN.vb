' Filter mapping record with change notification, linking a source (sourceSimon, sourceSName) to a
' target name (zielSName). It takes part in DevOps change tracking, where it is identified by its
' numeric ID and compared on the three marked name properties. Every setter raises PropertyChanged
' with no property name.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports SQLite
Imports SiMon_Classes.IO


Public Class clsFilterIN
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsFilterIN)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The identity is the ID as text, so an ID of 42 gives "42".
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsFilterIN).GetIdentifier
        Return ID.ToString
    End Function

    ''' <summary>
    ''' Does nothing, so the identifier can change only by setting ID directly.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsFilterIN).SetIdentifier

    End Sub
    ''' <summary>
    ''' Compares only the ShallowEqualProperty-marked properties, which here are the three names and
    ''' not ID.
    ''' </summary>
    Public Function ShallowEquals(other As clsFilterIN) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsFilterIN).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsFilterIN).GetDevOpsSaveType
        Return DevOpsSaveType.FilterIN
    End Function

    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set(value As Long)
            m_ID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_ID As Long

    <ShallowEqualProperty()>
    Public Property sourceSimon As String
        Get
            Return m_sourceSimon
        End Get
        Set(value As String)
            m_sourceSimon = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' The string fields have no defaults and start as Nothing.
    ''' </summary>
    Private m_sourceSimon As String

    <ShallowEqualProperty()>
    Public Property sourceSName As String
        Get
            Return m_sourceSName
        End Get
        Set(value As String)
            m_sourceSName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_sourceSName As String

    <ShallowEqualProperty()>
    Public Property zielSName As String
        Get
            Return m_zielSName
        End Get
        Set(value As String)
            m_zielSName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_zielSName As String

End Class
