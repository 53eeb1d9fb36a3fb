' Configuration records for scheduled calculations, neural networks and CGI data sources, each
' able to report a string key and a DevOps save type. The calculation record works out its next
' run time from a repetition start, type and step. Like the neural-network record, it raises
' PropertyChanged from selected setters so listeners learn of changes to scheduling and activity
' state. The CGI network record keeps runtime members (a BackgroundWorker, an HttpClient and a
' cancel flag) out of XML, next to its stored settings. It also derives an integer flag from the
' CGI script name whenever that name is assigned.
Imports SiMon_Classes.CSharp
Imports SiMon_Classes.CSharp.Extensions
Imports SiMon_Unsafe
Imports System.ComponentModel
Imports System.Xml.Serialization


''' <summary>
''' A scheduled calculation. It implements only the non-generic IDevOpsChangeable, so it has no
''' ShallowEquals, and its key is id, which SetIdentifier never changes.
''' </summary>
Public Class clsConfigTallenorCalc
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every caller in this class passes no name, so the event args carry Nothing, which listeners
    ''' conventionally read as all properties having changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional ByVal info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public CalcAssembly As Type
    ''' <summary>
    ''' CDate parses this initial text using the current culture's date format.
    ''' </summary>
    Dim _nextRun As Date = CDate("01.01.2014 00:00")
    Public Property nextRun As Date
        Get
            nextRun = _nextRun
        End Get
        Set(value As Date)
            _nextRun = value
            NotifyPropertyChanged()
        End Set
    End Property
    Dim _is_running As Integer = 0
    Public Property is_running As Integer
        Get
            is_running = _is_running
        End Get
        Set(value As Integer)
            _is_running = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Moves nextRun to the first step that is at or after now. It starts from the later of nextRun
    ''' and wdhStart, then adds wdhPar1 units of the chosen interval until the date is no longer in
    ''' the past. With wdhTyp Minute, wdhPar1 15, nextRun 10:00 and now 10:40, it steps to 10:15 and
    ''' 10:30 and stores 10:45.
    ''' </summary>
    Public Sub berechneNextRun()
        Try
            Dim intervalTyp As DateInterval
            Dim zahl As Integer
            Dim NextDate As Date
            If nextRun < wdhStart Then
                NextDate = wdhStart
            Else
                NextDate = nextRun

            End If
            ' einmalig always resets to wdhStart, even if that lies in the past. A wdhTyp value
            ' outside these cases leaves zahl at 0, so the starting date is stored unchanged.
            Select Case wdhTyp
                Case CalcWdhTyp.einmalig
                    zahl = 0
                    NextDate = wdhStart
                Case CalcWdhTyp.Minute
                    intervalTyp = DateInterval.Minute
                    zahl = wdhPar1
                Case CalcWdhTyp.Tag
                    intervalTyp = DateInterval.Day
                    zahl = wdhPar1
                Case CalcWdhTyp.Monat
                    intervalTyp = DateInterval.Month
                    zahl = wdhPar1
            End Select
            ' A step below 1 (wdhPar1 of 0 or less) could never bring the date up to now, so the
            ' loop is skipped and the starting date is kept.
            If zahl >= 1 Then
                While NextDate < Date.Now
                    NextDate = DateAdd(intervalTyp, zahl, NextDate)
                End While

            End If
            ' Assigning through the property raises PropertyChanged. Any exception, for example a
            ' DateAdd result beyond Date.MaxValue, is swallowed and leaves nextRun as it was.
            nextRun = NextDate
        Catch ex As Exception

        End Try

    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return id.ToString()
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        'Nothing to do here
    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.TallenorCalc
    End Function

    Public Enum CalcAggregationsstufe
        Minuten15 = 1
        Stunde = 2
        Tag = 3
        Monat = 4
        Jahr = 5
        Minute = 6
    End Enum

    ''' <summary>
    ''' Each member has an explicit number, so its integer value does not depend on declaration
    ''' order; each _mehrere member is its single counterpart plus 10.
    ''' </summary>
    Public Enum CalcMethode
        Summe = 1
        Minimum = 2
        Maximum = 3
        Durchschnitt = 4
        Summe_mehrere = 11
        Minimum_mehrere = 12
        Maximum_mehrere = 13
        Durchschnitt_mehrere = 14
        setDataKonfig = 50
        letzterTagesverlauf = 100
        letzterTagesverlaufProzentual = 101
        TagesverlaufZukunft = 102
        TagesverlaufZukunftProzentual = 103
        Quellcode = 998
        Funktion = 999
    End Enum
    ''' <summary>
    ''' Chooses the unit that berechneNextRun steps by; einmalig means no stepping at all.
    ''' </summary>
    Public Enum CalcWdhTyp
        einmalig = 0
        Minute = 1
        Tag = 2
        Monat = 3
    End Enum
    Public Property id As Integer
    Property aktiv As Integer
        Get
            aktiv = _aktiv
        End Get
        Set(value As Integer)
            _aktiv = value
            NotifyPropertyChanged()
        End Set
    End Property
    Dim _aktiv As Integer
    Property lastRun As Date
        Get
            lastRun = _lastRun
        End Get
        Set(value As Date)
            _lastRun = value
            NotifyPropertyChanged()
        End Set
    End Property
    Dim _lastRun As Date
    Property TargetDataConfigID As Integer

    Property TargetDataKonfigBez As String

    Property TargetDataValuetyp As Integer

    Property Interval As Integer

    Property v1 As CalcMethode

    Property v2 As CalcAggregationsstufe

    Property v3 As Integer

    Property v3Valuetyp As Integer

    Property v4 As Integer

    Property s1 As String = ""

    Property s2 As String = ""

    Property s3 As String = ""

    Property s4 As String = ""

    Public Property f1 As String

    Public Property gruppe As String

    Public Property preCalc As String = ""

    Public Property wdhStart As Date

    Public Property wdhTyp As CalcWdhTyp

    Public Property wdhPar1 As Integer

    Public Property wdhPar2 As Integer

    Public Property wdhEnde As Date

    Public Property refSName As String
End Class

''' <summary>
''' Neural-network settings keyed by sname. Only IsActive raises PropertyChanged; all other
''' properties are plain auto-properties.
''' </summary>
Public Class clsConfigNeuralNet
    Implements INotifyPropertyChanged
    Implements IInputOutput
    Implements IDevOpsChangeable(Of clsConfigNeuralNet)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(Optional ByVal info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return sname
    End Function

    ''' <summary>
    ''' Takes the first value as sname; Nothing or an empty array changes nothing.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        sname = identifierValues(0)
    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.NeuralNet
    End Function

    Public Function ShallowEquals(other As clsConfigNeuralNet) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigNeuralNet).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigNeuralNet)(Me, other)
    End Function

    Public Property ID As Integer
    Public Property sname As String
    Public Property bez As String
    Public Property InputDK As String
    Public Property InputNeurons As String
    Public Property NeuronTypes As String
    Public Property HiddenNeuronsCount As Integer
    Public Property LearningRate As Double
    Public Property Momentum As Double
    Public Property Epochs As Integer
    Public Property WeightsAndBiases As String
    Public Property StandardMeans As String
    Public Property StandardDev As String
    Public Property StandardDistinctValues As String
    Public Property Standardize As Boolean
    Public Property IsActive As Long
        Get
            IsActive = _isActive
        End Get
        Set
            _isActive = Value
            NotifyPropertyChanged()
        End Set
    End Property
    Dim _isActive As Long
    Public Property TrainRowPercent As Double
    Public Property TrainInterval As DateInterval
    Public Property TrainIntervalAmount As Integer
    Public Property TrainLastDate As Date
End Class

''' <summary>
''' Keyed by ID, which SetIdentifier leaves alone. Only divTag and refSName are tagged for the
''' comparison; the RealDKRef object is not.
''' </summary>
Public Class clsConfigCMICGIDATA
    Implements IDevOpsChangeable(Of clsConfigCMICGIDATA)
    Implements IInputOutput

    Public Property ID As Integer

    <ShallowEqualProperty>
    Public Property divTag As String

    Public Property RealDKRef As clsDataKonfig
    <ShallowEqualProperty>
    Public Property refSName As String
    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return ID.ToString()
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        'Do nothing
    End Sub

    Public Function ShallowEquals(other As clsConfigCMICGIDATA) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigCMICGIDATA).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigCMICGIDATA)(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.CMICGIData
    End Function
End Class

''' <summary>
''' CGI source settings plus per-instance runtime members. The worker, HTTP client, cancel flag and
''' counter are XmlIgnore, so XML holds just the settings.
''' </summary>
Public Class clsConfigCMICGINET
    Implements IDevOpsChangeable(Of clsConfigCMICGINET)
    Implements IInputOutput

    <XMLIgnore>
    Public CGI_Read_BackGroundWorker As New BackgroundWorker
    ''' <summary>
    ''' Being ReadOnly, the client is created once with the instance and cannot be replaced
    ''' afterwards.
    ''' </summary>
    <XMLIgnore>
    Public ReadOnly myHTTPclient As New Net.Http.HttpClient
    <XMLIgnore>
    Public ShallCancel As Boolean = False

    Public Property ID As Integer

    <ShallowEqualProperty>
    Public Property interval As Integer
    <XMLIgnore>
    Public Property counter As Integer
    <ShallowEqualProperty>
    Public Property bez As String
    <ShallowEqualProperty>
    Public Property ip As String
    ''' <summary>
    ''' Assigning cgi recomputes the flag: exactly "xnet_simon.cgi" gives 1, and any other name
    ''' gives 0. Because doXNETcgi has its own setter, whichever of the two is assigned last wins,
    ''' for example when a deserializer sets both.
    ''' </summary>
    <ShallowEqualProperty>
    Public Property cgi As String
        Get
            cgi = _cgi
        End Get
        Set(value As String)
            _cgi = value
            If _cgi = "xnet_simon.cgi" Then _doXNETcgi = 1 Else _doXNETcgi = 0
        End Set
    End Property
    <ShallowEqualProperty>
    Public Property doXNETcgi As Integer
        Get
            doXNETcgi = _doXNETcgi
        End Get
        Set
            _doXNETcgi = Value
        End Set
    End Property
    Dim _doXNETcgi As Integer
    Dim _cgi As String
    <ShallowEqualProperty>
    Public Property username As String
    <ShallowEqualProperty>
    Public Property pass As String
    ''' <summary>
    ''' Keyed by ID; SetIdentifier does nothing, so the key changes only when ID itself is assigned.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return ID.ToString()
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        'Do nothing
    End Sub

    Public Function ShallowEquals(other As clsConfigCMICGINET) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigCMICGINET).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigCMICGINET)(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.CMICGINet
    End Function
End Class
