' Represents a value with its date and an online marker, and groups such values under one
' reference id. Because istOnline carries IgnoreDataMember, serializers that honour that attribute
' write Wert and Datum but skip the marker. WerteColl raises change notifications, so bound views
' follow entries as they are added or removed.
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

Public Class clsWertMig

    ''' <summary>
    ''' The value is typed as Object, so any kind of value can be stored and readers must cast it.
    ''' </summary>
    Private m_Wert As Object
    Public Property Wert() As Object
        Get
            Return m_Wert
        End Get
        Set(ByVal value As Object)
            m_Wert = value
        End Set
    End Property

    Private m_Datum As DateTime
    Public Property Datum() As DateTime
        Get
            Return m_Datum
        End Get
        Set(ByVal value As DateTime)
            m_Datum = value
        End Set
    End Property

    ''' <summary>
    ''' Wird nicht an Clients gesendet
    ''' </summary>
    ''' <returns></returns>
    <IgnoreDataMember>
    Public Property istOnline() As Long
        Get
            Return m_istOnline
        End Get
        Set(ByVal value As Long)
            m_istOnline = value
        End Set
    End Property
    Private m_istOnline As Long
End Class

Public Class clsWertMigColl

    ''' <summary>
    ''' The collection is created with the object, but it is a public field, so callers can also
    ''' swap in a whole new collection.
    ''' </summary>
    Public WerteColl As ObservableCollection(Of clsWertMig) = New ObservableCollection(Of clsWertMig)

    Private m_refID As Long
    Public Property refID() As Long
        Get
            Return m_refID
        End Get
        Set(ByVal value As Long)
            m_refID = value
        End Set
    End Property
End Class
