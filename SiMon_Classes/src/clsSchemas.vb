' Plain property holders with no computation. clsSchemaDetail stores one schema entry's x, y,
' margins, further settings, reference IDs and its current Wert with the texts that belong to it.
' It also owns a collection of clsSchemaDetailRegel entries in Regeln, each storing an
' operatorstring, a wert and reference IDs. In clsSchemaDetail the setters from refAuswKonfigSub
' through Wert raise PropertyChanged, while ID, WertText, Bez, Dezimalen, Einheit, Datum and
' istOnline change silently; clsSchemaDetailRegel raises no notifications at all.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports SiMon_Languages

''' <summary>
''' Each instance starts with an empty Regeln collection, so it is never Nothing unless a caller
''' replaces the public field; additions and removals are reported by the collection's own
''' CollectionChanged, not by PropertyChanged.
''' </summary>
Public Class clsSchemaDetail
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every caller in this class passes no name, so the event carries a null property name, which
    ''' binding consumers treat as a change of all properties.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' ID raises no notification, unlike most of the setters that follow.
    ''' </summary>
    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set(value As Long)
            m_ID = value
        End Set
    End Property
    Private m_ID As Long

    Public Property refAuswKonfigSub As Long
        Get
            Return m_refAuswKonfigSub
        End Get
        Set(value As Long)
            m_refAuswKonfigSub = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_refAuswKonfigSub As Long

    Public Property refDataKonfig As Long
        Get
            Return m_refDataKonfig
        End Get
        Set(value As Long)
            m_refDataKonfig = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_refDataKonfig As Long

    Public Property x As Double
        Get
            Return m_x
        End Get
        Set(value As Double)
            m_x = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_x As Double

    Public Property y As Double
        Get
            Return m_y
        End Get
        Set(value As Double)
            m_y = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_y As Double

    Public Property schriftgroesse As Long
        Get
            Return m_schriftgroesse
        End Get
        Set(value As Long)
            m_schriftgroesse = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' New entries start with schriftgroesse 20, farbe "#000000" and typ 1; all other numbers start
    ''' at zero, Datum at the default Date value, and the remaining strings at Nothing.
    ''' </summary>
    Private m_schriftgroesse As Long = 20

    Public Property marginLinks As Double
        Get
            Return m_marginLinks
        End Get
        Set(value As Double)
            m_marginLinks = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_marginLinks As Double

    Public Property marginOben As Double
        Get
            Return m_marginOben
        End Get
        Set(value As Double)
            m_marginOben = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_marginOben As Double

    Public Property farbe As String
        Get
            Return m_farbe
        End Get
        Set(value As String)
            m_farbe = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_farbe As String = "#000000"

    ''' <summary>
    ''' zeigeBez, zeigeEinheit and standardBildBool are stored as Long, so any whole number is
    ''' accepted; nothing here limits them to a range.
    ''' </summary>
    Public Property zeigeBez As Long
        Get
            Return m_zeigeBez
        End Get
        Set(value As Long)
            m_zeigeBez = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_zeigeBez As Long

    Public Property zeigeEinheit As Long
        Get
            Return m_zeigeEinheit
        End Get
        Set(value As Long)
            m_zeigeEinheit = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_zeigeEinheit As Long

    Public Property standardBild As Long
        Get
            Return m_standardBild
        End Get
        Set(value As Long)
            m_standardBild = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_standardBild As Long

    Public Property standardBildBool As Long
        Get
            Return m_standardBildBool
        End Get
        Set(value As Long)
            m_standardBildBool = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_standardBildBool As Long

    Public Property targetID As Integer
        Get
            Return m_targetID
        End Get
        Set(value As Integer)
            m_targetID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_targetID As Integer

    Public Property typ As Integer
        Get
            Return m_typ
        End Get
        Set(value As Integer)
            m_typ = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_typ As Integer = 1

    ''' <summary>
    ''' Wert is the last notifying member; setting it does not touch WertText, Dezimalen or Einheit,
    ''' so those stay consistent only through whoever writes them.
    ''' </summary>
    Public Property Wert As Double
        Get
            Return m_Wert
        End Get
        Set(value As Double)
            m_Wert = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_Wert As Double

    ''' <summary>
    ''' A change to WertText is not announced by itself. Because the notifying setters use a null
    ''' name, which refreshes every binding, such a silent change becomes visible the next time any
    ''' notifying property of this entry is set.
    ''' </summary>
    Public Property WertText As String
        Get
            Return m_WertText
        End Get
        Set(value As String)
            m_WertText = value
        End Set
    End Property
    Private m_WertText As String

    Public Property Bez As String
        Get
            Return m_Bez
        End Get
        Set(value As String)
            m_Bez = value
        End Set
    End Property
    Private m_Bez As String

    Public Property Dezimalen As Integer
        Get
            Return m_Dezimalen
        End Get
        Set(value As Integer)
            m_Dezimalen = value
        End Set
    End Property
    Private m_Dezimalen As Integer

    Public Property Einheit As String
        Get
            Return m_Einheit
        End Get
        Set(value As String)
            m_Einheit = value
        End Set
    End Property
    Private m_Einheit As String

    Public Property Datum As Date
        Get
            Return m_Datum
        End Get
        Set(value As Date)
            m_Datum = value
        End Set
    End Property
    Private m_Datum As Date

    Public Property istOnline As Long
        Get
            Return m_istOnline
        End Get
        Set(value As Long)
            m_istOnline = value
        End Set
    End Property
    Private m_istOnline As Long

    'Beinhaltet die Regeln, die sich damit verknüpfen (muss zuerst geladen sein!)
    '------------------------------------------------------------------------------
    Public Regeln As New ObservableCollection(Of clsSchemaDetailRegel)

End Class
''' <summary>
''' Declares PropertyChanged and a private helper that raises it, but none of the setters call that
''' helper, so changes to a rule are never announced by this class.
''' </summary>
Public Class clsSchemaDetailRegel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set(value As Long)
            m_ID = value
        End Set
    End Property
    Private m_ID As Long

    Public Property refAusKonfigSub2DataKonfig As Long
        Get
            Return m_refAusKonfigSub2DataKonfig
        End Get
        Set(value As Long)
            m_refAusKonfigSub2DataKonfig = value
        End Set
    End Property
    Private m_refAusKonfigSub2DataKonfig As Long

    Public Property operatorstring As String
        Get
            Return m_operatorstring
        End Get
        Set(value As String)
            m_operatorstring = value
        End Set
    End Property
    Private m_operatorstring As String

    Public Property wert As Double
        Get
            Return m_wert
        End Get
        Set(value As Double)
            m_wert = value
        End Set
    End Property
    Private m_wert As Double

    Public Property refposBild As Long
        Get
            Return m_refposBild
        End Get
        Set(value As Long)
            m_refposBild = value
        End Set
    End Property
    Private m_refposBild As Long

    ''' <summary>
    ''' position is stored as given; Regeln keeps rules in the order they were added, and nothing
    ''' here sorts them by this value.
    ''' </summary>
    Public Property position As Long
        Get
            Return m_position
        End Get
        Set(value As Long)
            m_position = value
        End Set
    End Property
    Private m_position As Long

    Public Property istOnline As Long
        Get
            Return m_istOnline
        End Get
        Set(value As Long)
            m_istOnline = value
        End Set
    End Property
    Private m_istOnline As Long

End Class
