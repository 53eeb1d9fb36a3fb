' Holds the settings of one configurable data point together with its latest value, keeping that
' value in one typed backing field per kind (integer, bool-as-integer, double, text, date) chosen
' by valuetyp. The string properties SerialisationLastValue, LastValue and LastValueNoCulture
' parse into, or format from, whichever typed field valuetyp selects. Every typed value setter
' moves the old value into its matching "before" field, recomputes course, restarts or stops the
' fallback timer and raises change events. Setting lastvalueupdate records the current value in a
' bounded stack that Median, TimeperiodMaxValue and TimeperiodMinValue read. The FallBackZeit
' setter must create the timer and set _fallbackallowed before any value write can restart it; the
' timer raises FallBackHit if no value change arrives within the interval.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Text.Json.Serialization
Imports System.Threading
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Converters
Imports OneOf
Imports OneOf.Types
Imports SiMon_Classes.CSharp
Imports SiMon_Classes_CSharp

''' <summary>
''' The debugger shows each instance as its sName and valuetyp; DataContract limits contract
''' serialization to the members marked DataMember.
''' </summary>
<DebuggerDisplay("{sName}, {valuetyp}")>
<DataContract>
Public Class clsDataKonfig
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsDataKonfig)

    ''' <summary>
    ''' !!! HAS TO BE THE SAME AS IN DEVICES PROJECT !!!
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SystemDKID As Long = -1337

#Region "Constructors"

    ''' <summary>
    ''' Each new instance gets its own RuntimeGuid; Clone copies it, so a clone carries the same
    ''' Guid as its source.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        RuntimeGuid = Guid.NewGuid
    End Sub

#End Region

#Region "PropertyChanged"

    ''' <summary>
    ''' Carries no DataMember and is ignored by Newtonsoft, System.Text.Json and XmlSerializer, so
    ''' it is never written out with the configuration.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    <JsonIgnore>
    <XmlIgnore>
    Property RuntimeGuid As Guid

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' When no name is passed, CallerMemberName supplies the calling property's name, so "ID" is
    ''' raised from inside the ID setter.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))

    End Sub

    ''' <summary>
    ''' Called at the end of every typed lastvalue setter with that setter's name. With notify set,
    ''' it first updates the fallback timer, then raises PropertyChanged, then ValueChanged, which
    ''' also re-raises the string wrapper names. With notify False, only the debug event goes out,
    ''' so bound views see nothing.
    ''' </summary>
    Public Sub NotifyLastValueXChange(notify As Boolean, <CallerMemberName> Optional info As String = Nothing)

        If notify = True Then
            ResetTimerOnLastValueChanged()

            Me.NotifyPropertyChanged(info)
            Me.NotifyValueChanged(info)

        End If

        ' Runs whatever notify says, so debug listeners also see silent writes such as
        ' lastvaluenumeric(False) = 5.
        Me.NotifyLastValueXChangedForDebug(info)
    End Sub

    Public Sub NotifyLastValueXChangedForDebug(<CallerMemberName> Optional info As String = Nothing)
        Dim e As New PropertyChangedEventArgs(info)
        RaiseEvent DebugValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' MemberwiseClone is shallow. The clone shares the history stack, the semaphore, the lock
    ''' objects, the fallback timer and both lists with this instance, and its events start with the
    ''' same subscriber delegates. Pushing a value on one object's stack is therefore visible
    ''' through the other.
    ''' </summary>
    Public Function Clone() As clsDataKonfig

        Return Me.MemberwiseClone

    End Function

    ''' <summary>
    ''' Holds recent values as the strings LastValue returned at each timestamp change. Its capacity
    ''' starts at 0, so nothing is recorded until TimeperiodHistory resizes it; the lastvalueupdate
    ''' setter checks _maxSize before pushing.
    ''' </summary>
    <XmlIgnore>
    <Newtonsoft.Json.JsonIgnore>
    <JsonIgnore>
    Private StackedLastValues As New LimitedSizeStack(Of Object)(0)


#End Region

#Region "Notifiy Wrapper to Last Value for Viewer"

    ''' <summary>
    ''' Type.GetProperty matches public members case-sensitively and returns Nothing when no
    ''' property has that exact name.
    ''' </summary>
    Public Shared Function GetPropertyInfoByName(input As String) As System.Reflection.PropertyInfo

        Dim dkType = GetType(clsDataKonfig)
        Dim result = dkType.GetProperty(input)

        Return result
    End Function

    ''' <summary>
    ''' Names of the string views of the current value. They are raised again after each value
    ''' change and each valuetyp change, because their text depends on both. BeforeLastValue is not
    ''' in this list.
    ''' </summary>
    Private Shared LastValueWrapperProperies As New List(Of String) From {
        NameOf(SerialisationLastValue),
        NameOf(LastValue),
        NameOf(LastValueNoCulture),
        NameOf(LastValue2Double)
    }

    ''' <summary>
    ''' if no properties to notify are given, the default value OF LastValueWrapperProperies will be used
    ''' </summary>
    ''' <param name="propertiesToNotify"></param>
    Private Sub NotifyWrapperProperties(Optional propertiesToNotify As List(Of String) = Nothing)

        ' Passing Nothing selects the shared default list. The following Nothing check can only
        ' succeed if that shared list itself has been set to Nothing.
        If propertiesToNotify Is Nothing Then propertiesToNotify = LastValueWrapperProperies

        If propertiesToNotify Is Nothing Then Return
        If propertiesToNotify.Count <= 0 Then Return

        ' Each name becomes its own PropertyChanged event, so a binding on any single wrapper is
        ' refreshed.
        For Each Item In propertiesToNotify

            Me.NotifyPropertyChanged(Item)

        Next

    End Sub

#End Region

#Region "NotifyValueChanged"

    Public Event BeforeValueChanged As EventHandler(Of PropertyChangingWithValueEventArgs)
    ''' <summary>
    ''' Sends the property name (by default the caller's) and the supplied value in a
    ''' PropertyChangingWithValueEventArgs.
    ''' </summary>
    Private Sub NotifyBeforeValueChanged(<CallerMemberName> Optional info As String = Nothing, Optional value As Object = Nothing)
        RaiseEvent BeforeValueChanged(Me, New PropertyChangingWithValueEventArgs(info, value))
    End Sub

    Public Event ValueChanged As System.ComponentModel.PropertyChangedEventHandler
    ''' <summary>
    ''' Raises nothing at all while LastValueTriggerEnabled is False, including the wrapper-name
    ''' notifications, although NotifyLastValueXChange still raises PropertyChanged for the typed
    ''' property.
    ''' </summary>
    Private Sub NotifyValueChanged(<CallerMemberName> Optional info As String = Nothing)
        If Me.LastValueTriggerEnabled = False Then Return
        Dim e As New PropertyChangedEventArgs(info)
        RaiseEvent ValueChanged(Me, e)

        NotifyWrapperProperties(Nothing)

    End Sub

    ''' <summary>
    ''' Raised for every typed value write, including those made with notify set to False.
    ''' </summary>
    Public Event DebugValueChanged As PropertyChangedEventHandler

#End Region

#Region "FallBackHandling"

    ''' <summary>
    ''' FallBackHit is raised from the timer's Elapsed handler. System.Timers.Timer without a
    ''' SynchronizingObject runs that handler on a thread-pool thread, so UI subscribers must
    ''' marshal back themselves.
    ''' </summary>
    Public Event FallBackHit(DK As clsDataKonfig)

    Private Sub NotifyFallBackHit()

        RaiseEvent FallBackHit(Me)

    End Sub

#End Region

    ''' <summary>
    ''' Public object that callers can use as a SyncLock target; excluded from all serializers.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    <JsonIgnore>
    <XmlIgnore>
    Public MyLockObject As New Object

    ''' <summary>
    ''' Initial and maximum count of one, so only one holder can enter at a time; clones made by
    ''' Clone share this same semaphore.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    <JsonIgnore>
    <XmlIgnore>
    Public ReadOnly Property WriteSemaphore As New SemaphoreSlim(1, 1)

    Public Sub CutDate()
        ' Hands the configured period and the last-update timestamp field to
        ' DataKonfigTimeperiodHelpers.CutDate.
        DataKonfigTimeperiodHelpers.CutDate(timePeriod, m_lastvalueupdate)

    End Sub

    ''' <summary>
    ''' Computes the arithmetic mean of the stacked values and rebuilds StringOfLastValues as a
    ''' pipe-joined list. For stacked "2", "4", "9" it produces m_Median 5 and "2|4|9|", in the
    ''' order ReturnCopyedList yields them. Neither field raises a change notification here.
    ''' </summary>
    Public Sub CalcMedian()

        Try


            ' Text, XAML, DateTime and _nix points keep their previous Median and
            ' StringOfLastValues, because their entries cannot be summed.
            Select Case valuetyp
                Case DataKonfigTyp._String _
                     , DataKonfigTyp._XAML _
                     , DataKonfigTyp._DateTime _
                     , DataKonfigTyp._nix
                    Exit Sub

            End Select


            Dim zaehler As Integer = StackedLastValues.Count
            Dim dummy = StackedLastValues.ReturnCopyedList
            Dim total As Double = 0

            ' Cleared before the loop so every call rebuilds the text instead of appending to the
            ' last one; each entry ends with "|", including the final one.
            Me.m_StringOfLastValues = ""


            For Each Item In dummy

                m_StringOfLastValues = m_StringOfLastValues & Item.ToString & "|"
                ' CDbl uses the current culture, which matches the current-culture strings
                ' LastValue pushed onto the stack. A non-numeric entry throws, gets logged, and
                ' leaves m_Median unchanged with a partly built string.
                total += CDbl(Item)
            Next

            ' With an empty stack total is still 0, so the mean becomes 0 and no division by zero
            ' takes place.
            If zaehler > 0 Then
                m_Median = total / zaehler
            Else
                m_Median = total

            End If

        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A failed push is logged instead of thrown, so the lastvalueupdate setter still goes on to
    ''' shift the timestamps.
    ''' </summary>
    Private Sub PushToStackLastValues(myValue As Object)

        Try
            StackedLastValues.Push(myValue)
        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

#Region "Bedingen Datei"


    Private m_ID As Long
    ''' <summary>
    ''' ShallowEqualProperty(True) marks the members that take part in ShallowEquals; the XmlElement
    ''' Order values fix the element sequence in the XML output.
    ''' </summary>
    <XmlElement(Order:=3)>
    <DataMember>
    <ShallowEqualProperty(True)>
    Public Property ID() As Long
        Get
            Return m_ID


        End Get
        Set(ByVal value As Long)
            m_ID = value
            NotifyPropertyChanged()


        End Set
    End Property

    ''' <summary>
    ''' Unlike the other settings, its setter raises no PropertyChanged.
    ''' </summary>
    Private m_ToRefresh As Long
    ''' <summary>
    ''' 1 = ist aktualisiert
    ''' 0 = soll aktualisiert
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlElement(Order:=4)>
    <DataMember>
    Public Property ToRefresh() As Long
        Get
            Return m_ToRefresh


        End Get
        Set(ByVal value As Long)
            m_ToRefresh = value

        End Set
    End Property

    Private m_bez As String = ""
    ''' <summary>
    ''' clsAttDKPropType ties this property to an enumDKProperties key, a parse kind and a name;
    ''' GetAttDKPropTypeInfo finds properties through that key.
    ''' </summary>
    <XmlElement(Order:=5)>
    <DataMember>
    <ShallowEqualProperty(True)>
    <clsAttDKPropType(enumDKProperties._bez, enumParseType.stringParse, "bez")>
    Public Property bez() As String
        Get
            Return m_bez


        End Get
        Set(ByVal value As String)
            m_bez = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    Private m_sName As String = ""
    ''' <summary>
    ''' Acts as the identifier for GetIdentifier and SetIdentifier and appears in the debugger
    ''' display, yet it has no ShallowEqualProperty mark.
    ''' </summary>
    <XmlElement(Order:=6)>
    <DataMember>
    Public Property sName() As String
        Get
            Return m_sName


        End Get
        Set(ByVal value As String)

            m_sName = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    Private m_Dezimalen As Long
    ''' <summary>
    ''' Number of decimals stored with the point; nothing in this class rounds or formats with it.
    ''' </summary>
    <XmlElement(Order:=7)>
    <DataMember>
    <ShallowEqualProperty(True)>
    <clsAttDKPropType(enumDKProperties._dezimalen, enumParseType.longParse, "Dezimalen")>
    Public Property Dezimalen() As Long
        Get
            Return m_Dezimalen


        End Get
        Set(ByVal value As Long)
            m_Dezimalen = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    Private m_Einheit As String = ""
    <XmlElement(Order:=8)>
    <DataMember>
    <ShallowEqualProperty(True)>
    <clsAttDKPropType(enumDKProperties._einheit, enumParseType.stringParse, "Einheit")>
    Public Property Einheit() As String
        Get
            Return m_Einheit

        End Get
        Set(ByVal value As String)
            m_Einheit = value
            NotifyPropertyChanged()

        End Set
    End Property


    ''' <summary>
    ''' Decides which typed field every wrapper, UpdateCourse and LastValue2Double use. Its XML
    ''' Order of 1 writes it before the LastValue element (Order 2), so when XML is read back in
    ''' document order, the value is parsed against the type already set.
    ''' </summary>
    Private m_valuetyp As DataKonfigTyp
    <XmlElement(Order:=1)>
    <DataMember>
    <ShallowEqualProperty(True)>
    <clsAttDKPropType(enumDKProperties._valuetyp, enumParseType.dontParse, "valuetyp")>
    <Newtonsoft.Json.JsonConverter(GetType(StringEnumConverter))>
    Public Property valuetyp() As DataKonfigTyp
        Get
            Return m_valuetyp

        End Get
        Set(ByVal value As DataKonfigTyp)
            m_valuetyp = value
            NotifyPropertyChanged()
            ' Changing the type converts no stored value; each typed field keeps its content, and
            ' the wrappers simply start exposing another field, which is why they are re-notified
            ' here.
            NotifyWrapperProperties(Nothing)

        End Set
    End Property

#Region "Value Properties"

#Region "Value X to Serialisation String"

    ''' <summary>
    ''' Lastvalue muss immer als String übergeben werden, um die OPC Verbindung nicht über zu belasten
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlElement(ElementName:="LastValue", Order:=2)>
    <DataMember>
    Public Property SerialisationLastValue() As String
        Get
            ' Numeric and DateTime values go through ToWebsocketString, while Bool and Integer use
            ' plain ToString. _nix and any other type fall through to an empty string.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool
                    Return lastvaluebool.ToString

                Case DataKonfigTyp._Integer
                    Return lastvalueint.ToString

                Case DataKonfigTyp._Numeric
                    Return lastvaluenumeric.ToWebsocketString

                Case DataKonfigTyp._String
                    Return lastvaluetext

                Case DataKonfigTyp._XAML
                    Return lastvaluetext

                Case DataKonfigTyp._DateTime
                    Return lastvaluedatetime.ToWebsocketString

            End Select

            Return ""

        End Get
        Set(ByVal value As String)

            ' Writes go through the typed properties, so each parse shifts the old value into its
            ' before field, recomputes course and raises notifications. VB passes a property given
            ' to a ByRef parameter by copying it in and writing it back after the call. When the
            ' parse fails, the typed setter therefore runs twice: bool 1 followed by "x" first
            ' stores 0 with before 1, then stores 0 again with before 0, leaving course 0.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool

                    If Integer.TryParse(value, Me.lastvaluebool) = False Then

                        lastvaluebool = 0

                    End If

                Case DataKonfigTyp._Integer

                    If Long.TryParse(value, Me.lastvalueint) = False Then

                        lastvalueint = 0

                    End If

                Case DataKonfigTyp._Numeric

                    ' Reads numbers with _WebsocketCulture and NumberStyles.Any, the same culture
                    ' object the getter's ToWebsocketString extension is paired with in this file.
                    If Double.TryParse(value, NumberStyles.Any, _WebsocketCulture, Me.lastvaluenumeric) = False Then


                        lastvaluenumeric = 0.0

                    End If

                Case DataKonfigTyp._String

                    lastvaluetext = value

                Case DataKonfigTyp._XAML

                    lastvaluetext = value

                Case DataKonfigTyp._DateTime

                    ' AssumeLocal treats a date string that has no offset as local time; on
                    ' failure the value becomes DateTime.MinValue.
                    If Date.TryParse(value, _WebsocketCulture, Globalization.DateTimeStyles.AssumeLocal,
                                     Me.lastvaluedatetime) = False Then

                        lastvaluedatetime = DateTime.MinValue

                    End If

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Je nach Datentyp wertet diese property den String aus oder castet diesen in einen anderen Datentypen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public Property LastValue() As String
        Get
            ' Numbers are formatted with Double.ToString under the current culture, so 3.5 reads
            ' "3,5" under a German culture. A DateTime is converted to text implicitly, also with
            ' the current culture.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool
                    Return lastvaluebool.ToString

                Case DataKonfigTyp._Integer
                    Return lastvalueint.ToString

                Case DataKonfigTyp._Numeric
                    Return lastvaluenumeric.ToString

                Case DataKonfigTyp._String
                    Return lastvaluetext

                Case DataKonfigTyp._XAML
                    Return lastvaluetext

                Case DataKonfigTyp._DateTime
                    Return lastvaluedatetime

            End Select

            Return ""

        End Get
        Set(ByVal value As String)

            ' Parses exactly like the SerialisationLastValue setter (with _WebsocketCulture), then
            ' adds the three extra notifications below.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool

                    If Integer.TryParse(value, Me.lastvaluebool) = False Then

                        lastvaluebool = 0

                    End If

                Case DataKonfigTyp._Integer

                    If Long.TryParse(value, Me.lastvalueint) = False Then

                        lastvalueint = 0

                    End If

                Case DataKonfigTyp._Numeric

                    If Double.TryParse(value, NumberStyles.Any, _WebsocketCulture, Me.lastvaluenumeric) = False Then

                        lastvaluenumeric = 0.0

                    End If

                Case DataKonfigTyp._String

                    lastvaluetext = value

                Case DataKonfigTyp._XAML

                    lastvaluetext = value

                Case DataKonfigTyp._DateTime

                    If Date.TryParse(value, _WebsocketCulture, Globalization.DateTimeStyles.AssumeLocal,
                                     Me.lastvaluedatetime) = False Then

                        lastvaluedatetime = DateTime.MinValue

                    End If

            End Select
            ' The before fields and the before timestamp are announced because the typed setters
            ' just moved the previous value into them.
            NotifyPropertyChanged("BeforeLastValue")
            NotifyPropertyChanged("BeforeDatum")
            NotifyPropertyChanged("LastValue")

        End Set
    End Property

    ''' <summary>
    '''  Je nach Datentyp wertet diese property den String aus, ohne die systemeinstellung der cultur zu verwenden 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public Property LastValueNoCulture() As String
        Get
            ' ToString and Date.TryParse are called here without a format provider, so both the
            ' getter and the setter use the current culture.
            Select Case m_valuetyp
                Case DataKonfigTyp._Bool
                    Return lastvaluebool.ToString
                Case DataKonfigTyp._Integer
                    Return lastvalueint.ToString
                Case DataKonfigTyp._Numeric
                    Return lastvaluenumeric.ToString
                Case DataKonfigTyp._String
                    Return lastvaluetext
                Case DataKonfigTyp._XAML
                    Return lastvaluetext
                Case DataKonfigTyp._DateTime
                    Return lastvaluedatetime.ToString

            End Select

            Return ""

        End Get
        Set(ByVal value As String)

            Select Case m_valuetyp

                Case DataKonfigTyp._Bool
                    If Integer.TryParse(value, Me.lastvaluebool) = False Then
                        lastvaluebool = 0
                    End If

                Case DataKonfigTyp._Integer
                    If Long.TryParse(value, Me.lastvalueint) = False Then
                        lastvalueint = 0
                    End If

                Case DataKonfigTyp._Numeric
                    ' This TryParse overload uses the current culture and the default number
                    ' style, unlike the _WebsocketCulture parsing in LastValue.
                    If Double.TryParse(value, Me.lastvaluenumeric) = False Then
                        lastvaluenumeric = 0.0
                    End If

                Case DataKonfigTyp._String
                    lastvaluetext = value

                Case DataKonfigTyp._XAML
                    lastvaluetext = value

                Case DataKonfigTyp._DateTime
                    If Date.TryParse(value, Me.lastvaluedatetime) = False Then
                        lastvaluedatetime = DateTime.MinValue
                    End If

            End Select
            NotifyPropertyChanged("BeforeLastValue")
            NotifyPropertyChanged("BeforeDatum")
            NotifyPropertyChanged("LastValueNoCulture")

        End Set
    End Property

#End Region

#Region "Value X before to value X"

    <XmlIgnore>
    Public Property BeforeLastValue() As String
        Get
            ' Reads the before fields directly. For a _nix type it returns an empty string.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool
                    Return m_beforelastvaluebool.ToString
                Case DataKonfigTyp._Integer
                    Return m_beforelastvalueint.ToString
                Case DataKonfigTyp._Numeric
                    Return m_beforelastvaluenumeric.ToString
                Case DataKonfigTyp._String
                    Return m_beforelastvaluetext
                Case DataKonfigTyp._XAML
                    Return m_beforelastvaluetext
                Case DataKonfigTyp._DateTime
                    Return m_beforelastvaluedatetime

            End Select

            Return ""

        End Get
        Set(ByVal value As String)

            ' Writes only the before field for the current type. Unparseable text becomes 0 or
            ' DateTime.MinValue; course and the current value stay untouched.
            Select Case m_valuetyp

                Case DataKonfigTyp._Integer

                    If Int64.TryParse(value, Me.m_beforelastvalueint) = True Then
                        m_beforelastvalueint = value
                    Else
                        m_beforelastvalueint = 0
                    End If

                Case DataKonfigTyp._Bool

                    If Integer.TryParse(value, Me.m_beforelastvaluebool) = True Then
                        m_beforelastvaluebool = value
                    Else
                        m_beforelastvaluebool = 0

                    End If

                Case DataKonfigTyp._Numeric

                    If Double.TryParse(value, Me.m_beforelastvaluenumeric) = True Then
                        m_beforelastvaluenumeric = value
                    Else
                        m_beforelastvaluenumeric = 0.0

                    End If

                Case DataKonfigTyp._String

                    m_beforelastvaluetext = value

                Case DataKonfigTyp._XAML

                    m_beforelastvaluetext = value

                Case DataKonfigTyp._DateTime
                    If Date.TryParse(value, Me.m_beforelastvaluedatetime) = True Then
                        m_beforelastvaluedatetime = value
                    Else
                        m_beforelastvaluedatetime = DateTime.MinValue

                    End If


            End Select
            ' Only BeforeLastValue is announced; ValueChanged and the fallback timer are not
            ' involved.
            NotifyPropertyChanged("BeforeLastValue")

        End Set
    End Property

#End Region

#Region "Versteckte Properties"

#Region "Lastvaluenumeric"

    Private m_lastvaluenumeric As Double


    ''' <summary>
    ''' Diese Propertie wird vom System verwendet
    ''' </summary>
    ''' <param name="Nullval">Dieser Wert muss immer übergeben werden, da sich diese Property sonst in einer Windows Form verwendbar würde, allerdings ohne den Nebeneffekt, nämlich den Beforewert aufzufüllen</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property lastvaluenumeric(Optional ByVal notify As Boolean = True, Optional ByVal Nullval As Object = 1) As Double
        Get

            Return m_lastvaluenumeric

        End Get
        Set(ByVal value As Double)
            ' A Nullval of Nothing skips the store, the before shift and UpdateCourse but still
            ' runs the notification path, which lets a caller re-announce the current value. The
            ' default 1 means a plain assignment always stores.
            If Not IsNothing(Nullval) Then
                m_beforelastvaluenumeric = m_lastvaluenumeric
                m_lastvaluenumeric = value

                ' Runs after both fields are updated so the comparison sees the new value against
                ' the one it replaced; for example, 4 replacing 7 gives course -1.
                UpdateCourse()
            End If
            NotifyLastValueXChange(notify)

        End Set
    End Property

#End Region

#Region "Lastvaluebool"

    ''' <summary>
    ''' Holds the bool kind as an Integer, so 0 and 1 parse and compare numerically, and
    ''' UpdateCourse reports 0 to 1 as course 1.
    ''' </summary>
    Private m_lastvaluebool As Integer

    <XmlIgnore>
    Public Property lastvaluebool(Optional ByVal notify As Boolean = True, Optional ByVal Nullval As Object = 1) As Integer
        Get

            Return m_lastvaluebool

        End Get
        Set(ByVal value As Integer)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluebool = m_lastvaluebool
                m_lastvaluebool = value
                UpdateCourse()
            End If
            NotifyLastValueXChange(notify)

        End Set
    End Property

#End Region

#Region "Lastvalueint"

    ''' <summary>
    ''' The Integer kind uses a 64-bit field, so text beyond the Int32 range still parses in the
    ''' wrappers.
    ''' </summary>
    Private m_lastvalueint As Int64

    <XmlIgnore>
    Public Property lastvalueint(Optional ByVal notify As Boolean = True, Optional ByVal Nullval As Object = 1) As Int64
        Get

            Return m_lastvalueint

        End Get
        Set(ByVal value As Int64)

            If Not IsNothing(Nullval) Then
                m_beforelastvalueint = m_lastvalueint
                m_lastvalueint = value
                UpdateCourse()
            End If
            NotifyLastValueXChange(notify)

        End Set
    End Property

#End Region

#Region "Lastvaluetext"

    ''' <summary>
    ''' Holds the text for both the String and XAML kinds; LastValue2Double also reads it when it
    ''' looks numeric.
    ''' </summary>
    Private m_lastvaluetext As String = ""

    <XmlIgnore>
    Public Property lastvaluetext(Optional ByVal notify As Boolean = True, Optional ByVal Nullval As Object = 1) As String
        Get
            Return m_lastvaluetext

        End Get
        Set(ByVal value As String)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluetext = m_lastvaluetext
                m_lastvaluetext = value
                UpdateCourse()
            End If
            NotifyLastValueXChange(notify)


        End Set
    End Property

#End Region

#Region "Lastvaluedatetime"

    ''' <summary>
    ''' Holds the DateTime kind; LastValue2Double exposes it as Ticks and rebuilds it from Ticks as
    ''' local time.
    ''' </summary>
    Private m_lastvaluedatetime As Date

    <XmlIgnore>
    Public Property lastvaluedatetime(Optional ByVal notify As Boolean = True, Optional ByVal Nullval As Object = 1) As Date
        Get

            Return m_lastvaluedatetime

        End Get
        Set(ByVal value As Date)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluedatetime = m_lastvaluedatetime
                m_lastvaluedatetime = value

                UpdateCourse()
            End If
            NotifyLastValueXChange(notify)

        End Set
    End Property

#End Region

#Region "Lastvalueupdate"

    ''' <summary>
    ''' Timestamp of the last value update, shared with Datum. Only this setter records history and
    ''' shifts the before timestamp.
    ''' </summary>
    Private m_lastvalueupdate As Date

    <XmlIgnore>
    Public Property lastvalueupdate(Optional ByVal notify As Boolean = True,
                                    Optional ByVal Nullval As Object = 1) As Date
        Get

            Return m_lastvalueupdate


        End Get
        Set(ByVal value As Date)

            If Not IsNothing(Nullval) Then

                ' History is recorded only after TimeperiodHistory has given the stack a positive
                ' size.
                If StackedLastValues._maxSize > 0 Then

                    ' Because of VB precedence, this reads (m_lastvalueupdate = value) = False,
                    ' which is True when the timestamp changes. A new timestamp pushes the current
                    ' LastValue; a repeated timestamp replaces the top entry. Set the typed value
                    ' before the timestamp, or the stack records the previous value.
                    If m_lastvalueupdate = value = False Then
                        PushToStackLastValues(LastValue)
                    Else
                        StackedLastValues.OverrideLast(LastValue)
                    End If

                End If

                ' The before timestamp takes the old value only when Nullval is present, just like
                ' the typed values.
                m_beforelastvalueupdate = m_lastvalueupdate
                m_lastvalueupdate = value

            End If
            ' Datum and BeforeDatum share the timestamp fields, so they are announced together
            ' with this property; ValueChanged here still depends on LastValueTriggerEnabled.
            If notify Then
                Me.NotifyPropertyChanged()
                Me.NotifyValueChanged()
                Me.NotifyPropertyChanged(NameOf(Datum))
                Me.NotifyPropertyChanged(NameOf(BeforeDatum))
            End If

        End Set
    End Property

#End Region

#Region "BeforeLastValueNumeric"

    <XmlIgnore>
    Private m_beforelastvaluenumeric As Double

    <XmlIgnore>
    Public Property beforelastvaluenumeric(Optional ByVal notify As Boolean = True,
                                           Optional ByVal Nullval As Object = 1) As Double
        Get

            Return m_beforelastvaluenumeric


        End Get
        Set(ByVal value As Double)

            ' Writes the before value only: course is not recomputed and ValueChanged is not
            ' raised, so course can disagree with the stored pair until the next typed write.
            If Not IsNothing(Nullval) Then
                m_beforelastvaluenumeric = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

#Region "Beforelastvaluebool"

    <XmlIgnore>
    Private m_beforelastvaluebool As Integer

    <XmlIgnore>
    Public Property beforelastvaluebool(Optional ByVal notify As Boolean = True,
                                        Optional ByVal Nullval As Object = 1) As Integer
        Get

            Return m_beforelastvaluebool


        End Get
        Set(ByVal value As Integer)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluebool = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

#Region "Beforelastvalueint"

    <XmlIgnore>
    Private m_beforelastvalueint As Int64

    <XmlIgnore>
    Public Property beforelastvalueint(Optional ByVal notify As Boolean = True,
                                       Optional ByVal Nullval As Object = 1) As Int64
        Get

            Return m_beforelastvalueint


        End Get
        Set(ByVal value As Int64)

            If Not IsNothing(Nullval) Then
                m_beforelastvalueint = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

#Region "Beforelastvaluetext"

    <XmlIgnore>
    Private m_beforelastvaluetext As String

    <XmlIgnore>
    Public Property beforelastvaluetext(Optional ByVal notify As Boolean = True,
                                        Optional ByVal Nullval As Object = 1) As String
        Get

            Return m_beforelastvaluetext


        End Get
        Set(ByVal value As String)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluetext = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

#Region "Beforelastvaluedatetime"

    <XmlIgnore>
    Private m_beforelastvaluedatetime As Date

    <XmlIgnore>
    Public Property beforelastvaluedatetime(Optional ByVal notify As Boolean = True,
                                            Optional ByVal Nullval As Object = 1) As Date
        Get

            Return m_beforelastvaluedatetime


        End Get
        Set(ByVal value As Date)

            If Not IsNothing(Nullval) Then
                m_beforelastvaluedatetime = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

#Region "Beforelastvalueupdate"

    <XmlIgnore>
    Private m_beforelastvalueupdate As Date


    <XmlIgnore>
    Public Property beforelastvalueupdate(Optional ByVal notify As Boolean = True,
                                          Optional ByVal Nullval As Object = 1) As Date
        Get

            Return m_beforelastvalueupdate


        End Get
        Set(ByVal value As Date)

            If Not IsNothing(Nullval) Then
                m_beforelastvalueupdate = value
            End If
            If notify Then Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Serializes timer decisions coming from several value writes so that a stop and a restart
    ''' cannot interleave.
    ''' </summary>
    Private SyncObjResetTimerOnLastValue As New Object
    Private Sub ResetTimerOnLastValueChanged()

        ' _fallbackallowed becomes True only after the FallBackZeit setter has created the timer,
        ' so this gate keeps the timer calls below from running against a missing timer.
        If _fallbackallowed = True Then

            SyncLock SyncObjResetTimerOnLastValue

                ' The string form is parsed with the current culture and compared with the
                ' Double; text that is not a number counts as different. While the value
                ' differs from FallBackWert, the countdown restarts from the full interval.
                ' Once it equals FallBackWert the timer stops, so FallBackHit is not raised
                ' while the fallback value itself is present.
                Dim currentValue As Double
                ' With FallBackWert 0, a LastValue of "0" stops the timer, while "7" or "abc"
                ' starts a fresh countdown.
                If Double.TryParse(LastValue, currentValue) = False OrElse currentValue <> FallBackWert Then
                    FallBackTimerRestart()
                Else
                    FallBackTimerStop()
                End If
            End SyncLock

        End If

    End Sub

#End Region

    <XmlIgnore>
    Private m_course As Integer
    <XmlIgnore>
    Public Property course() As Integer
        Get
            Return m_course

        End Get
        Set(ByVal value As Integer)

            m_course = value
            NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Helper Function to update course on before lastvalue changes
    ''' </summary>
    Private Sub UpdateCourse()

        ' Compares the current value with the before value for the active type through the public
        ' properties. Text kinds report 1 for any difference and never -1. DateTime compares
        ' chronologically, and _nix always gives 0. Any exception is swallowed and course keeps
        ' its old value.
        Try
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool

                    If lastvaluebool = beforelastvaluebool Then
                        course = 0
                    ElseIf lastvaluebool > beforelastvaluebool Then
                        course = 1
                    Else
                        course = -1
                    End If

                Case DataKonfigTyp._Integer

                    If lastvalueint = beforelastvalueint Then
                        course = 0
                    ElseIf lastvalueint > beforelastvalueint Then
                        course = 1
                    Else
                        course = -1
                    End If

                Case DataKonfigTyp._Numeric

                    If lastvaluenumeric = beforelastvaluenumeric Then
                        course = 0
                    ElseIf lastvaluenumeric > beforelastvaluenumeric Then
                        course = 1
                    Else
                        course = -1
                    End If

                Case DataKonfigTyp._String

                    If lastvaluetext = beforelastvaluetext Then
                        course = 0
                    ElseIf lastvaluetext <> beforelastvaluetext Then
                        course = 1
                    End If

                Case DataKonfigTyp._XAML

                    If lastvaluetext = beforelastvaluetext Then
                        course = 0
                    ElseIf lastvaluetext <> beforelastvaluetext Then
                        course = 1
                    End If

                Case DataKonfigTyp._DateTime

                    If lastvaluedatetime = beforelastvaluedatetime Then
                        course = 0
                    ElseIf lastvaluedatetime > beforelastvaluedatetime Then
                        course = 1
                    ElseIf lastvaluedatetime < beforelastvaluedatetime Then
                        course = -1
                    End If


                Case DataKonfigTyp._nix

                    course = 0

            End Select
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Date"


    ''' <summary>
    ''' Serialized form of the update timestamp; it shares the field with lastvalueupdate. Its
    ''' setter skips the history stack, the before shift and ValueChanged, so loading a saved
    ''' configuration records no history.
    ''' </summary>
    <XmlElement(Order:=9)>
    <DataMember>
    Public Property Datum() As Date
        Get
            Return m_lastvalueupdate


        End Get
        Set(ByVal value As Date)
            m_lastvalueupdate = value
            Me.NotifyPropertyChanged()


        End Set
    End Property

    ''' <summary>
    ''' Second view of the before timestamp. Writing it raises only its own PropertyChanged.
    ''' </summary>
    <XmlIgnore>
    Public Property BeforeDatum As Date
        Get
            Return m_beforelastvalueupdate


        End Get
        Set(ByVal value As Date)
            m_beforelastvalueupdate = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

#End Region

    Private m_istOnline As Long
    ''' <summary>
    ''' Online status kept as a Long; this class only stores it and announces changes.
    ''' </summary>
    <XmlElement(Order:=10)>
    <ShallowEqualProperty(True)>
    <DataMember>
    Public Property istOnline() As Long
        Get
            Return m_istOnline


        End Get
        Set(ByVal value As Long)
            m_istOnline = value

            Me.NotifyPropertyChanged()

        End Set
    End Property

    Private m_backup As Long
    ''' <summary>
    ''' Backup setting kept as a Long; it takes part in ShallowEquals and is otherwise only stored
    ''' here.
    ''' </summary>
    <XmlElement(Order:=11)>
    <ShallowEqualProperty(True)>
    <DataMember>
    Public Property backup() As Long
        Get
            Return m_backup

        End Get
        Set(ByVal value As Long)
            m_backup = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Defaults to NoTimePeriod; CutDate passes it to DataKonfigTimeperiodHelpers together with the
    ''' update timestamp.
    ''' </summary>
    Private m_timePeriod As DataKonfigTimeperiod = DataKonfigTimeperiod.NoTimePeriod
    <XmlElement(Order:=12)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._timeperiod, enumParseType.intParse, "timePeriod")>
    Public Property timePeriod() As DataKonfigTimeperiod
        Get
            Return m_timePeriod

        End Get
        Set(ByVal value As DataKonfigTimeperiod)
            m_timePeriod = value
            Me.NotifyPropertyChanged()

        End Set
    End Property


    ''' <summary>
    ''' Bit field. Bit 0 set means write history; bit 1 set means do not write the last value.
    ''' History 1 gives write-history True and write-last-value True, 2 gives False and False, 3
    ''' gives True and False.
    ''' </summary>
    Private m_history As Int32
    <XmlElement(Order:=13)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._history, enumParseType.intParse, "history")>
    Public Property history() As Integer
        Get
            Return m_history

        End Get
        Set(ByVal Wert As Integer)
            ' BitArray built from one Integer holds 32 bits with the least significant bit at
            ' index 0, so the bit positions below index straight into it.
            m_history = Wert

            ' Jetzt müsste ich eigentlich noch die Bits Validieren
            Me.historyAsBitArray = New BitArray(New Integer() {history})

            ' Unten nur der Vollständigkeit halber !!
            Me.NotifyPropertyChanged()


        End Set
    End Property

    Private m_historyAsBitArray As BitArray
    <XmlIgnore>
    Public Property historyAsBitArray() As BitArray
        Get

            ' When the array was never built (for example, history was never assigned), the
            ' self-assignment runs the setter; history 0 yields 32 false bits.
            If m_historyAsBitArray Is Nothing Then
                ' Fallback wenn die Daten aus der Datenbank oder sonst wo herkommen
                history = history
            End If

            Return m_historyAsBitArray
        End Get
        Private Set(ByVal value As BitArray)

            m_historyAsBitArray = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Bit indexes that IsWriteHistory, IsWriteLastValue and GenerateHistoryIntFromInfo all use.
    ''' </summary>
    Private Shared HistoryBitPosition As Int32 = 0
    Private Shared WriteLastValueBitPosition As Int32 = 1

    Public Function IsWriteHistory() As Boolean

        Return historyAsBitArray(HistoryBitPosition)

    End Function

    Public Function IsWriteLastValue() As Boolean

        ' Inverted: a cleared bit 1 means the last value is written.
        Return (historyAsBitArray(WriteLastValueBitPosition) = False)

    End Function

    ''' <summary>
    ''' Inverse of IsWriteHistory and IsWriteLastValue: (True, True) gives 1, (False, False) gives 2
    ''' and (True, False) gives 3. Feeding the result into history reproduces both flags.
    ''' </summary>
    Public Shared Function GenerateHistoryIntFromInfo(WriteHistory As Boolean, WriteLastValue As Boolean) As Integer

        Dim Bits As New BitArray(New Integer() {0})
        Bits.Set(HistoryBitPosition, WriteHistory)

        ' Umgekehrte Information in die DB übertragen
        Bits.Set(WriteLastValueBitPosition, Not WriteLastValue)

        Dim Result(0) As Integer
        Bits.CopyTo(Result, 0)

        Return Result(0)

    End Function


    Private m_maxHistoryCount As Long
    ''' <summary>
    ''' Stored and compared only; this class never reads it to limit anything.
    ''' </summary>
    <XmlElement(Order:=25)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._maxhistorycount, enumParseType.longParse, "MaxHistoryCount")>
    Public Property MaxHistoryCount() As Long
        Get
            Return m_maxHistoryCount

        End Get
        Set(ByVal value As Long)
            m_maxHistoryCount = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 instead of 0; this class only stores it and announces changes.
    ''' </summary>
    Private m_Uebertragung As Int32 = 1
    <XmlElement(Order:=14)>
    <ShallowEqualProperty(True)>
    <DataMember>
    Public Property Uebertragung() As Integer
        Get
            Return m_Uebertragung

        End Get
        Set(ByVal value As Integer)
            m_Uebertragung = value
            Me.NotifyPropertyChanged()

        End Set
    End Property


    ''' <summary>
    ''' This value and the onlyOnChange, time2change, level, min/max and change-range settings that
    ''' follow are only stored and announced here; nothing in this class uses them to filter values.
    ''' </summary>
    Private m_FilterOUT As Int32
    <XmlElement(Order:=15)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._filterout, enumParseType.intParse, "FilterOUT")>
    Public Property FilterOUT() As Integer
        Get
            Return m_FilterOUT

        End Get
        Set(ByVal Wert As Integer)
            m_FilterOUT = Wert
            Me.NotifyPropertyChanged()


        End Set
    End Property

    Private m_onlyOnChange As Int32
    <XmlElement(Order:=16)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._onlyonchange, enumParseType.intParse, "onlyOnChange")>
    Public Property onlyOnChange() As Int32
        Get
            Return m_onlyOnChange

        End Get
        Set(ByVal Wert As Int32)
            m_onlyOnChange = Wert
            Me.NotifyPropertyChanged()


        End Set
    End Property

    Private m_time2change As Int32
    <XmlElement(Order:=17)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._time2change, enumParseType.intParse, "time2change")>
    Public Property time2change() As Int32
        Get
            Return m_time2change

        End Get
        Set(ByVal Wert As Int32)
            m_time2change = Wert
            Me.NotifyPropertyChanged()


        End Set
    End Property

    Private m_onlyOnChangeLevel As Double
    <XmlElement(Order:=18)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._onlyonchangelevel, enumParseType.doubleParse, "onlyOnChangeLevel")>
    Public Property onlyOnChangeLevel() As Double
        Get
            Return m_onlyOnChangeLevel

        End Get
        Set(ByVal Wert As Double)
            m_onlyOnChangeLevel = Wert
            Me.NotifyPropertyChanged()


        End Set
    End Property

    Private m_minValue As Double
    <XmlElement(Order:=19)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._minvalue, enumParseType.doubleParse, "minValue")>
    Public Property minValue() As Double
        Get
            Return m_minValue

        End Get
        Set(ByVal value As Double)
            m_minValue = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    Private m_maxValue As Double
    <XmlElement(Order:=20)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._maxvalue, enumParseType.doubleParse, "maxValue")>
    Public Property maxValue() As Double
        Get
            Return m_maxValue

        End Get
        Set(ByVal value As Double)
            m_maxValue = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    Private m_valueChangeTimeRange As Double
    <XmlElement(Order:=21)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._valuechangetimerange, enumParseType.doubleParse, "valueChangeTimeRange")>
    Public Property valueChangeTimeRange() As Double
        Get
            Return m_valueChangeTimeRange

        End Get
        Set(ByVal value As Double)
            m_valueChangeTimeRange = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    Private m_valueChangeRange As Double
    <XmlElement(Order:=22)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._valuechangerange, enumParseType.doubleParse, "valueChangeRange")>
    Public Property valueChangeRange() As Double
        Get
            Return m_valueChangeRange

        End Get
        Set(ByVal value As Double)
            m_valueChangeRange = value
            Me.NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Nothing is ignored and keeps the previous text. Otherwise the string is split on "|" with
    ''' empty parts dropped, so "a||b|" becomes a, b.
    ''' </summary>
    Private m_IgnoreValuesString As String = ""
    <XmlElement(Order:=23)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._ignorevalues, enumParseType.stringParse, "ignorevalues")>
    Public Property IgnoreValuesString() As String
        Get
            Return m_IgnoreValuesString
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                m_IgnoreValuesString = value
                ' The collection is replaced by a new instance, so handlers attached to the old
                ' collection's CollectionChanged see no later updates.
                m_IgnoreValuesList = New ObservableCollection(Of String)(m_IgnoreValuesString.Split(New String() {"|"},
                                                System.StringSplitOptions.RemoveEmptyEntries))
                Me.NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt only by the IgnoreValuesString setter; editing this collection does not change the
    ''' string that gets serialized.
    ''' </summary>
    <XmlIgnore>
    Public m_IgnoreValuesList As New ObservableCollection(Of String)
    Private m_TargetNetworksString As String = ""
    <XmlElement(Order:=24)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._routertargetnetwork, enumParseType.stringParse, "routertargetnetwork")>
    Public Property TargetNetworksString() As String
        Get
            Return m_TargetNetworksString
        End Get
        Set(ByVal value As String)
            ' Same rules as IgnoreValuesString: Nothing is ignored, and the text is split on "|"
            ' with empties removed into a new ListOfTargetNetworks.
            If value IsNot Nothing Then
                m_TargetNetworksString = value
                ListOfTargetNetworks = m_TargetNetworksString.Split(New String() {"|"},
                                                System.StringSplitOptions.RemoveEmptyEntries).ToList
                Me.NotifyPropertyChanged()

            End If

        End Set

    End Property

    ''' <summary>
    ''' Rebuilt only by the TargetNetworksString setter; edits to it are not written back to the
    ''' string.
    ''' </summary>
    <XmlIgnore>
    Public ListOfTargetNetworks As New List(Of String)


    Private m_Revisionssicher As Int32
    ''' <summary>
    ''' Stored as an Int32, compared by ShallowEquals and otherwise only announced when it changes.
    ''' </summary>
    <XmlElement(Order:=26)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._revisionssicher, enumParseType.intParse, "Revisionssicher")>
    Public Property Revisionssicher() As Int32
        Get
            Return m_Revisionssicher

        End Get
        Set(ByVal value As Int32)

            m_Revisionssicher = value
            Me.NotifyPropertyChanged()


        End Set
    End Property

    ''' <summary>
    ''' The getter recomputes from the stack on every read, including when serializers read it. A
    ''' value set here survives only until the next read, unless the type is one CalcMedian skips.
    ''' </summary>
    Private m_Median As Double = 0
    <XmlElement(Order:=27)>
    <ShallowEqualProperty(True)>
    <DataMember>
    Public Property Median() As Double
        Get
            CalcMedian()
            Return m_Median
        End Get
        Set(ByVal value As Double)
            m_Median = value
            Me.NotifyPropertyChanged()

        End Set
    End Property


    ''' <summary>
    ''' Refreshed only as a side effect of reading Median, so reading it first can return text from
    ''' an earlier calculation.
    ''' </summary>
    Private m_StringOfLastValues As String = ""
    <XmlElement(Order:=28)>
    <ShallowEqualProperty(True)>
    <DataMember>
    Public Property StringOfLastValues() As String
        Get

            Return m_StringOfLastValues

        End Get
        Set(value As String)
            m_StringOfLastValues = value
            Me.NotifyPropertyChanged()
        End Set
    End Property


    <XmlElement(Order:=29)>
    <DataMember>
    Public ReadOnly Property TimeperiodMaxValue() As Double
        Get

            ' Double.MinValue works as the "nothing found" mark. For stacked "3", "7", "5" the
            ' result is 7; an empty stack gives 0. An unparseable entry ends the scan early with
            ' the largest value seen so far.
            Dim Result As Double = Double.MinValue
            Try
                For Each Item In StackedLastValues
                    If Result < Double.Parse(Item) Then
                        Result = Double.Parse(Item)
                    End If
                Next

            Catch ex As Exception


            End Try


            If Result = Double.MinValue Then
                Result = 0
            End If

            Return Result
        End Get

    End Property

    <XmlElement(Order:=30)>
    <DataMember>
    Public ReadOnly Property TimeperiodMinValue() As Double
        Get
            ' Mirror of TimeperiodMaxValue with Double.MaxValue as the mark: "3", "7", "5" give 3,
            ' and an empty stack gives 0.
            Dim Result As Double = Double.MaxValue
            Try
                For Each Item In StackedLastValues
                    If Result > Double.Parse(Item) Then
                        Result = Double.Parse(Item)
                    End If
                Next

            Catch ex As Exception

            End Try


            If Result = Double.MaxValue Then
                Result = 0
            End If

            Return Result
        End Get

    End Property

    Private m_TimeperiodHistory As Int32 = 0
    <XmlElement(Order:=31)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._timeperiodhistory, enumParseType.intParse, "TimeperiodHistory")>
    Public Property TimeperiodHistory() As Int32
        Get
            Return m_TimeperiodHistory

        End Get
        Set(ByVal value As Int32)

            m_TimeperiodHistory = value
            ' Resizes the history stack; 0 turns recording in lastvalueupdate off, matching the
            ' stack's initial size.
            StackedLastValues.Resetmaxsize(value)
            Me.NotifyPropertyChanged()

        End Set
    End Property

    Public Function GetTargetNetworksAsList() As List(Of String)

        Dim result As New List(Of String)
        Try
            ' Builds a fresh list from the string on each call, independent of
            ' ListOfTargetNetworks; an empty string yields an empty list.
            result = m_TargetNetworksString.Split(New String() {"|"}, System.StringSplitOptions.RemoveEmptyEntries).ToList

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Value that stops the fallback countdown while LastValue equals it; changing it does not
    ''' touch the running timer.
    ''' </summary>
    Private _FallBackWert As Double
    <XmlElement(Order:=32)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._fallbackwert, enumParseType.doubleParse, "FallBackWert")>
    Public Property FallBackWert As Double
        Get

            Return _FallBackWert

        End Get
        Set(value As Double)
            _FallBackWert = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    Private _FallBackZeit As Long
    <XmlElement(Order:=33)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._fallbackzeit, enumParseType.longParse, "FallBackZeit")>
    Public Property FallBackZeit As Long
        Get
            Return _FallBackZeit
        End Get
        Set(value As Long)
            _FallBackZeit = value

            ' _FallBackWert is a Double, so IsNothing returns False and the block is entered
            ' whenever FallBackZeit is positive.
            If IsNothing(_FallBackWert) = False Then


                ' Zero or a negative number leaves any existing timer and _fallbackallowed as they
                ' were.
                If _FallBackZeit > 0 Then

                    ' The first positive value creates the timer; later values stop the running
                    ' one before changing its interval.
                    If IsNothing(FallBackTimer) = True Then
                        FallBackTimer = New System.Timers.Timer

                    Else
                        FallBackTimerStop()

                    End If


                    ' Seconds to milliseconds: FallBackZeit 30 gives an interval of 30000.
                    FallBackTimer.Interval = _FallBackZeit * 1000

                    Me._fallbackallowed = True

                    ' Removing before adding keeps the handler attached once, however often
                    ' FallBackZeit is set, and removing a handler that is not attached has no
                    ' effect.
                    RemoveHandler FallBackTimer.Elapsed, AddressOf FallBackTimer_Elapsed
                    AddHandler FallBackTimer.Elapsed, AddressOf FallBackTimer_Elapsed

                    ' Starts the countdown straight away unless the current value already equals
                    ' FallBackWert.
                    ResetTimerOnLastValueChanged()


                End If

            End If


            Me.NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Public gate for all timer calls from value writes; while it is True the timer must exist.
    ''' </summary>
    <XmlIgnore>
    Public _fallbackallowed As Boolean = False

    ''' <summary>
    ''' Stored, compared and announced only; this class never applies InitWert itself.
    ''' </summary>
    Private _InitWertVerwenden As Boolean
    <XmlElement(Order:=34)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._initwertverwenden, enumParseType.dontParse, "InitWertVerwenden")>
    Public Property InitWertVerwenden As Boolean
        Get
            Return _InitWertVerwenden
        End Get
        Set(value As Boolean)
            _InitWertVerwenden = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Initial value stored as a Double; it is announced and compared but not written into any
    ''' value field here.
    ''' </summary>
    Private _InitWert As Double
    <XmlElement(Order:=35)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._initwert, enumParseType.doubleParse, "InitWert")>
    Public Property InitWert As Double

        Get
            Return _InitWert
        End Get
        Set(value As Double)
            _InitWert = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Viewer flag that is only stored, compared by ShallowEquals and announced here.
    ''' </summary>
    Private _ViewerVariable As Boolean
    <XmlElement(Order:=36)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._viewervariable, enumParseType.dontParse, "ViewerVariable")>
    Public Property ViewerVariable As Boolean
        Get
            Return _ViewerVariable
        End Get
        Set(value As Boolean)
            _ViewerVariable = value
            NotifyPropertyChanged()

        End Set
    End Property

    ''' <summary>
    ''' Brackets are needed because ReadOnly is a VB keyword; assigning this property does not block
    ''' value writes in this class.
    ''' </summary>
    Private _ReadOnly As Boolean
    <XmlElement(Order:=37)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._readonly, enumParseType.dontParse, "ReadOnly")>
    Public Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            _ReadOnly = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Configuration flag that is only stored, compared and announced in this class.
    ''' </summary>
    Private _IsConfig As Boolean
    <XmlElement(Order:=38)>
    <ShallowEqualProperty(True)>
    <DataMember>
    <clsAttDKPropType(enumDKProperties._isconfig, enumParseType.dontParse, "IsConfig")>
    Public Property IsConfig As Boolean
        Get
            Return _IsConfig
        End Get
        Set(value As Boolean)
            _IsConfig = value
            Me.NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Created lazily by the FallBackZeit setter. The stop, start and restart helpers dereference
    ''' it, so none of them may run before that setter has received a positive value.
    ''' </summary>
    Private FallBackTimer As Timers.Timer
    ''' <summary>
    ''' Stopping first makes a countdown fire once, even though System.Timers.Timer repeats by
    ''' default; the next value change restarts it.
    ''' </summary>
    Private Sub FallBackTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs)

        ' Timer anhalten
        FallBackTimerStop()

        NotifyFallBackHit()

    End Sub
    ''' <summary>
    ''' Serializes the Stop and Start calls so a restart from a value write and a stop from Elapsed
    ''' do not interleave.
    ''' </summary>
    Private FallBackTimerLockObject As New Object

    Private Sub FallBackTimerStop()

        SyncLock FallBackTimerLockObject

            FallBackTimer.Stop()

        End SyncLock


    End Sub

    Private Sub FallBackTimerStart()


        SyncLock FallBackTimerLockObject
            ' Starts under the same lock as the stop and restart helpers.
            FallBackTimer.Start()

        End SyncLock


    End Sub

    Private Sub FallBackTimerRestart()
        SyncLock FallBackTimerLockObject

            ' Stop followed by Start makes System.Timers.Timer count the full Interval again from
            ' now.
            FallBackTimer.Stop()
            FallBackTimer.Start()

        End SyncLock


    End Sub


    ''' <summary>
    ''' Diese Propertie nutzt das weitest gehend kasierte lastvaluetext, um numerische Werte abzulegen, die immer
    ''' per InvariantCulture formatiert sind
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <SkipValueCopyDuringReflection(True)>
    <XmlIgnore>
    Public Property LastValue2Double() As Double
        Get
            Try
                ' Bool and Integer come back as their numbers, and Numeric as is. Text counts only
                ' if IsNumeric accepts it under the current culture, otherwise 0. DateTime comes
                ' back as its Ticks.
                Select Case m_valuetyp

                    Case DataKonfigTyp._Bool
                        Return m_lastvaluebool

                    Case DataKonfigTyp._Integer
                        Return m_lastvalueint

                    Case DataKonfigTyp._Numeric
                        Return m_lastvaluenumeric

                    Case DataKonfigTyp._String
                        If IsNumeric(m_lastvaluetext) Then
                            Return CDbl(m_lastvaluetext)

                        End If

                    Case DataKonfigTyp._XAML
                        If IsNumeric(m_lastvaluetext) Then
                            Return CDbl(m_lastvaluetext)

                        End If

                    Case DataKonfigTyp._DateTime

                        Return m_lastvaluedatetime.Ticks

                End Select
            Catch ex As Exception
                Return 0
            End Try

            Return 0

        End Get
        Set(ByVal value As Double)
            ' Writes the backing fields directly: no before shift, no course update, no fallback
            ' reset and no ValueChanged, only this property's PropertyChanged.
            Select Case m_valuetyp

                Case DataKonfigTyp._Bool
                    Dim Test As Integer = 0
                    ' The Double is turned into text with the current culture before parsing, so
                    ' 1.0 becomes "1" and stores 1, while 2.5 fails and leaves the field
                    ' unchanged.
                    If Integer.TryParse(value, Test) = True Then
                        m_lastvaluebool = Test
                    End If

                Case DataKonfigTyp._Integer
                    Dim Test As Long = 0
                    If Long.TryParse(value, Test) = True Then
                        m_lastvalueint = Test
                    End If

                Case DataKonfigTyp._Numeric
                    m_lastvaluenumeric = value

                Case DataKonfigTyp._String
                    m_lastvaluetext = value.ToString

                Case DataKonfigTyp._XAML
                    m_lastvaluetext = value.ToString

                Case DataKonfigTyp._DateTime

                    ' CLng rounds the value to whole ticks and marks the result as local time,
                    ' undoing the getter's Ticks conversion.
                    m_lastvaluedatetime = New DateTime(CLng(value), DateTimeKind.Local)

            End Select
            NotifyPropertyChanged("LastValue2Double")

        End Set
    End Property

    ''' <summary>
    ''' Newtonsoft writes valuetyp by member name through StringEnumConverter, and XmlSerializer
    ''' writes enum names too, so renaming a member changes stored configurations.
    ''' </summary>
    Public Enum DataKonfigTyp
        <Description("nix")>
        _nix = 0
        <Description("Integer")>
        _Integer = 1
        <Description("Bool")>
        _Bool = 2
        <Description("Numeric")>
        _Numeric = 3
        <Description("String")>
        _String = 4
        <Description("XAML")>
        _XAML = 5
        <Description("DateTime")>
        _DateTime = 6
    End Enum

    ''' <summary>
    ''' Keys that clsAttDKPropType attaches to properties for GetAttDKPropTypeInfo. Values are
    ''' implicit from 0, so inserting a member shifts the numbers of all later ones, and _unknown
    ''' maps to no property.
    ''' </summary>
    Public Enum enumDKProperties
        _unknown
        _bez
        _dezimalen
        _einheit
        _valuetyp
        _timeperiod
        _history
        _filterout
        _onlyonchange
        _time2change
        _onlyonchangelevel
        _minvalue
        _maxvalue
        _valuechangerange
        _valuechangetimerange
        _ignorevalues
        _routertargetnetwork
        _maxhistorycount
        _revisionssicher
        _timeperiodhistory
        _fallbackwert
        _fallbackzeit
        _initwertverwenden
        _initwert
        _viewervariable
        _readonly
        _isconfig
    End Enum

    ''' <summary>
    ''' Controls only the ValueChanged event and its wrapper notifications; PropertyChanged for the
    ''' typed properties still fires while it is False.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    <JsonIgnore>
    <XmlIgnore>
    Public Property LastValueTriggerEnabled() As Boolean
        Get
            Return _LastValueTriggerEnabled
        End Get
        Set(value As Boolean)
            _LastValueTriggerEnabled = value
            NotifyPropertyChanged()

        End Set
    End Property

    Dim _LastValueTriggerEnabled As Boolean = True


#Region "AttribTypprüfungen"

    ''' <summary>
    ''' Each check list starts as Nothing rather than empty, so code that reads them must test for
    ''' Nothing first.
    ''' </summary>
    <XmlIgnore>
    Public WriteCheckList_Bool As List(Of DelegateCheckNoType) = Nothing
    <XmlIgnore>
    Public WriteCheckList_Numeric As List(Of DelegateCheckNoType) = Nothing
    <XmlIgnore>
    Public WriteCheckList_Integer As List(Of DelegateCheckNoType) = Nothing
    <XmlIgnore>
    Public WriteCheckList_String As List(Of DelegateCheckNoType) = Nothing
    <XmlIgnore>
    Public WriteCheckList_Blob As List(Of DelegateCheckNoType) = Nothing
    <XmlIgnore>
    Public WriteCheckList_DateTime As List(Of DelegateCheckNoType) = Nothing

    ''' <summary>
    ''' Both arguments are ByRef, so a check can replace the configuration object or the write input
    ''' it was given.
    ''' </summary>
    Public Delegate Function DelegateCheckNoType(ByRef myDK As clsDataKonfig, ByRef Input As clsWriteAction_Input) As Boolean

    ''' <summary>
    ''' Shared cache from enumDKProperties to PropertyInfo, filled on the first lookup.
    ''' </summary>
    Private Shared InfoClsAttDKPropType As Dictionary(Of enumDKProperties, Reflection.PropertyInfo) = Nothing

    Public Shared Function GetAttDKPropTypeInfo(infoToFind As enumDKProperties) As Reflection.PropertyInfo

        Dim Result As Reflection.PropertyInfo = Nothing

        Try
            If InfoClsAttDKPropType Is Nothing Then

                ' Only properties carrying clsAttDKPropType are included, keyed by the attribute's
                ' _MyType. If two properties share a key, ToDictionary throws; the error is
                ' logged, Nothing is returned and the cache stays empty, so the next call tries
                ' again.
                InfoClsAttDKPropType = GetType(clsDataKonfig).GetProperties.
                Where(Function(x) Attribute.IsDefined(x, GetType(clsAttDKPropType))).
                ToDictionary(Function(x) CType(x.GetCustomAttributes(GetType(clsAttDKPropType), True)?(0), clsAttDKPropType)._MyType, Function(y) y)

            End If

            If InfoClsAttDKPropType IsNot Nothing Then
                ' A key without a property, such as _unknown, returns Nothing.
                If InfoClsAttDKPropType.ContainsKey(infoToFind) Then
                    Result = InfoClsAttDKPropType(infoToFind)
                End If
            End If

        Catch ex As Exception
            LogError(ex, True)
            Result = Nothing
        End Try

        Return Result

    End Function

#End Region

#Region "Property ShallowEqual mi tOther"
    ''' <summary>
    ''' sName serves as the identifier for IDevOpsChangeable.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsDataKonfig).GetIdentifier
        Return sName
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsDataKonfig).SetIdentifier

        ' Nothing or an empty array leaves sName unchanged; only the first element is used.
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then
            Return
        End If

        sName = identifierValues(0)

    End Sub

    ''' <summary>
    ''' Delegates to ShallowCompareHelper.AreShallowEqual and returns either True or an
    ''' UnequalPropertyValueInfo.
    ''' </summary>
    Public Function ShallowEquals(other As clsDataKonfig) As OneOf.OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsDataKonfig).ShallowEquals

        Return ShallowCompareHelper.AreShallowEqual(Me, other)

    End Function

    ''' <summary>
    ''' Every instance reports the Datakonfigs save type.
    ''' </summary>
    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsDataKonfig).GetDevOpsSaveType

        Return DevOpsSaveType.Datakonfigs

    End Function


#End Region

#End Region

End Class
