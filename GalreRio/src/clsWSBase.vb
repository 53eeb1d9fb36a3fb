' Abstract base for a WebSocket connection, which derived classes complete by supplying Init and
' CloseAllConnections. The constructor makes sure a logger exists, and a field initializer gives
' each instance a GUID that tags its info log lines. Derived code reports link health by setting
' ConnectionUsable. Only a real change of that value retunes the ping timer, promotes a
' trying-to-connect state to the matching connected state and raises ConnectionStateChanged.
' Connection events are posted to the SynchronizationContext captured at construction, or to one
' set later through ChangeSyncContext, while PropertyChanged is raised on the calling thread.
Imports System.Collections.ObjectModel
Imports System.Timers
Imports SiMon_Classes
Imports WebSockets.Common
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports SiMon_Logging
Imports System.Threading
Imports WebSockets.Common.Punchthrough
Imports System.Collections.Concurrent
Imports WebSockets.Events
Imports WebSockets.Server
Imports WebSockets.Client
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Public MustInherit Class clsWSBase
    Implements INotifyPropertyChanged, IWebsocket


#Region "Init"
    ''' <summary>
    ''' Log sink taken from InitInfo in the constructor; LogError and LogInfo do nothing while it is
    ''' Nothing.
    ''' </summary>
    Private LogWrapper As clsMainLogger
    ''' <summary>
    ''' Shared by all instances and read only when the constructor has to build a default logger.
    ''' </summary>
    Public Shared LoggerPlatform As clsMainLogger.LoggerPlatform =
            clsMainLogger.LoggerPlatform.CSWin ''Ensure that you set the correct logger platform here
    ''' <summary>
    ''' One lock for the whole type, so GuidGen serialises GUID creation across every instance.
    ''' </summary>
    Private Shared GuidLock As New Object
    ''' <summary>
    ''' Captured on the constructing thread. If the object is built on a UI thread, connection
    ''' events are posted back to it; on a thread without a context this is Nothing and events are
    ''' raised synchronously.
    ''' </summary>
    Dim context As SynchronizationContext = SynchronizationContext.Current
    ''' <summary>
    ''' Field initializers such as MyGUID run before this body, so the GUID is already there for the
    ''' default log name. A missing logger is created and written back onto the passed InitInfo, so
    ''' any other holder of that object sees it too.
    ''' </summary>
    Public Sub New(NewInitInfo As clsWSInitInfo)
        InitInfo = NewInitInfo
        If InitInfo.logginObj Is Nothing Then
            InitInfo.logginObj = New WebSocketLogger(New clsMainLogger(True, True, "clsWSBaseLog_" & MyGUID.ToString(), LoggerPlatform, True, Nothing))
        End If
        LogWrapper = InitInfo.logginObj.GetLogWrapper()
    End Sub
    Protected pingMessage As String = ""
    Protected pingAnswer As String = ""

    ''' <summary>
    ''' Called by InitConnection; the derived class opens its connection here.
    ''' </summary>
    Protected MustOverride Sub Init()
    ''' <summary>
    ''' Called by ManuallyClose after WasManuallyKilled is already True.
    ''' </summary>
    Protected MustOverride Sub CloseAllConnections()

    ''' <summary>
    ''' Starts as Nothing and must be assigned before ArmPingTimer, RestartPingTimerIfArmed or
    ''' DisarmPingTimer run; CheckIfConnectionUseable only retunes it once it exists.
    ''' </summary>
    Public WebSocketPingTimer As System.Timers.Timer = Nothing
    ''' <summary>
    ''' Guards pingTimerActive together with Start and Stop, so a disarm cannot fall between a
    ''' restart's flag check and its Start call.
    ''' </summary>
    Private ReadOnly pingTimerLock As New Object
    ''' <summary>
    ''' True from ArmPingTimer until DisarmPingTimer. A tick still running when the link closes
    ''' then leaves the timer stopped instead of re-arming it.
    ''' </summary>
    Protected pingTimerActive As Boolean = False

    ''' <summary>
    ''' The flag is set inside the lock before starting, so a concurrent restart already sees the
    ''' timer as armed.
    ''' </summary>
    Protected Sub ArmPingTimer()
        SyncLock pingTimerLock
            pingTimerActive = True
            WebSocketPingTimer.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the timer only while armed; after DisarmPingTimer this does nothing.
    ''' </summary>
    Protected Sub RestartPingTimerIfArmed()
        SyncLock pingTimerLock
            If pingTimerActive Then WebSocketPingTimer.Start()
        End SyncLock
    End Sub

    Protected Sub DisarmPingTimer()
        SyncLock pingTimerLock
            pingTimerActive = False
            WebSocketPingTimer.Stop()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Interval in milliseconds used while the link is not usable. It is applied only when
    ''' usability changes, so edits take effect at the next change.
    ''' </summary>
    Public PingTimerInterval As Double = 1000
    ''' <summary>
    ''' Applied once the link becomes usable, e.g. moving from 1000 ms while connecting to 5000 ms
    ''' after connect.
    ''' </summary>
    Public PingTimerIntervalAfterConnect As Double = 5000
    Public InitInfo As clsWSInitInfo = Nothing
    ''' <summary>
    ''' Target of the single-argument SendWebSocket; Nothing until a derived class assigns it.
    ''' </summary>
    Public activeClient As WebSocketBase = Nothing
    Public MyGUID As Guid = GuidGen()
    ''' <summary>
    ''' Last usability value acted on. Because it starts False, an initial ConnectionUsable = False
    ''' raises no state event.
    ''' </summary>
    Private oldConnectionState As Boolean = False


    Public Sub InitConnection() Implements IWebsocket.InitConnection
        Init()
    End Sub

    Public Function GetActiveClient() As WebSocketBase Implements IWebsocket.GetActiveClient
        Return activeClient
    End Function

    Public Function GetWSBase() As clsWSBase Implements IWebsocket.GetWSBase
        Return Me
    End Function

#End Region

#Region "Events"

    Public Event TextReceived(sender As Object, e As TextFrameEventArgs) Implements IWebsocket.TextReceived
    Public Event JObjectReceived(sender As Object, e As JObject) Implements IWebsocket.JObjectReceived

    Public Event ConnectionInformationAsEnumChanged(sender As Object, e As enumConnectionInformation) Implements IWebsocket.ConnectionInformationAsEnumChanged

    Public Event ConnectionStateChanged(sender As Object, isConnected As Boolean) Implements IWebsocket.ConnectionStateChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' CallerMemberName fills name with the calling member's name when it is omitted.
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberNameAttribute()> Optional name As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>
    ''' When a context is set, the value travels as Post's state argument and is cast back inside
    ''' the callback; otherwise the event is raised synchronously.
    ''' </summary>
    Private Sub OnConnectionInformationChangedPost(e As enumConnectionInformation)
        If context IsNot Nothing Then
            context.Post(Sub(state) OnConnectionInformationChanged(CType(state, enumConnectionInformation)), e)
        Else
            OnConnectionInformationChanged(e)
        End If
    End Sub

    Private Sub OnConnectionInformationChanged(e As enumConnectionInformation)
        RaiseEvent ConnectionInformationAsEnumChanged(Me, e)
    End Sub

    Private Sub OnConnectionStateChanged(isConnected As Boolean)
        RaiseEvent ConnectionStateChanged(Me, isConnected)
    End Sub

    ''' <summary>
    ''' Logs the new usability and the current connection information before dispatching. Exceptions
    ''' from logging, posting or synchronous handlers are logged, not rethrown.
    ''' </summary>
    Private Sub OnConnectionStateChangedPost(isConnected As Boolean)
        Try
            LogInfo($"ConnectionUseableStateChanged to: {isConnected}")
            LogInfo($"Further connection information: {ConnectionInformationEnumValue.ToString}")
            If context IsNot Nothing Then
                context.Post(Sub(state) OnConnectionStateChanged(CBool(state)), isConnected)
            Else
                OnConnectionStateChanged(isConnected)
            End If

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Protected Sub RaiseEventTextReceived(sender As Object, e As TextFrameEventArgs)
        RaiseEvent TextReceived(sender, e)
    End Sub

    ''' <summary>
    ''' Listeners always receive this instance as sender; the sender argument is not forwarded.
    ''' </summary>
    Protected Sub RaiseEventJObjectReceived(sender As Object, e As JObject)
        RaiseEvent JObjectReceived(Me, e)
    End Sub


#End Region

#Region "Properties"


    Private Shared Function GuidGen() As Guid
        SyncLock GuidLock
            Return Guid.NewGuid()
        End SyncLock
    End Function
    Dim _wasManuallyKilled As Boolean = False
    ''' <summary>
    ''' Raises PropertyChanged on every set, even when the value is unchanged.
    ''' </summary>
    Public Property WasManuallyKilled() As Boolean Implements IWebsocket.WasManuallyKilled
        Get
            Return _wasManuallyKilled
        End Get
        Set(ByVal Value As Boolean)
            _wasManuallyKilled = Value
            OnPropertyChanged(NameOf(WasManuallyKilled))
        End Set
    End Property

    Dim _ConnectionInformationEnumValue As enumConnectionInformation = enumConnectionInformation.wsConnInfo_unknown
    Public Property ConnectionInformationEnumValue As enumConnectionInformation Implements IWebsocket.ConnectionInformationEnumValue
        Get
            Return _ConnectionInformationEnumValue
        End Get
        Set(ByVal Value As enumConnectionInformation)
            ' Change guard: setting the current value again raises neither PropertyChanged nor the
            ' enum event.
            If Value <> _ConnectionInformationEnumValue Then
                _ConnectionInformationEnumValue = Value
                ' PropertyChanged is raised on the calling thread, whereas the enum event goes
                ' through OnConnectionInformationChangedPost.
                OnPropertyChanged(NameOf(ConnectionInformationEnumValue))
                OnConnectionInformationChangedPost(_ConnectionInformationEnumValue)
            End If
        End Set
    End Property


    Dim _connectionUseable As Boolean
    ''' <summary>
    ''' Acts only when usability differs from oldConnectionState, so repeated sets of the same value
    ''' are ignored here.
    ''' </summary>
    Private Sub CheckIfConnectionUseable()
        Try
            Dim myConnectionUsableState As Boolean = ConnectionUsable
            If oldConnectionState <> myConnectionUsableState Then
                oldConnectionState = myConnectionUsableState
                ' Example: going from unusable to usable moves the interval from PingTimerInterval
                ' (1000) to PingTimerIntervalAfterConnect (5000); the reverse restores 1000.
                If WebSocketPingTimer IsNot Nothing Then
                    If myConnectionUsableState Then
                        WebSocketPingTimer.Interval = PingTimerIntervalAfterConnect
                    Else
                        WebSocketPingTimer.Interval = PingTimerInterval
                    End If
                End If


                ' Only the transition to usable rewrites the information value; becoming unusable
                ' leaves it as it was.
                If myConnectionUsableState Then
                    ' Each trying-to-connect state maps to its connected counterpart, e.g.
                    ' wsConnInfo_tryingToConnectPunchThrough becomes
                    ' wsConnInfo_connectedPunchThrough. Any other current state, including one
                    ' that is already connected, becomes wsConnInfo_unknown.
                    Select Case ConnectionInformationEnumValue
                        Case enumConnectionInformation.wsConnInfo_tryingToConnectLocal
                            SetConnectionInformation(enumConnectionInformation.wsConnInfo_connectedLocal)
                        Case enumConnectionInformation.wsConnInfo_tryingToConnectPunchThrough
                            SetConnectionInformation(enumConnectionInformation.wsConnInfo_connectedPunchThrough)
                        Case enumConnectionInformation.wsConnInfo_tryingToConnectToRouter
                            SetConnectionInformation(enumConnectionInformation.wsConnInfo_connectedRouter)
                        Case Else
                            SetConnectionInformation(enumConnectionInformation.wsConnInfo_unknown)
                    End Select
                End If
                ' Runs after the information update, so the log line in
                ' OnConnectionStateChangedPost shows the mapped connected state.
                OnConnectionStateChangedPost(myConnectionUsableState)
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Derived code sets this to report link health. PropertyChanged fires on every set, then
    ''' CheckIfConnectionUseable decides whether anything else happens.
    ''' </summary>
    Public Property ConnectionUsable As Boolean Implements IWebsocket.ConnectionUsable
        Get
            Return _connectionUseable
        End Get
        Set(ByVal Value As Boolean)
            _connectionUseable = Value
            OnPropertyChanged(NameOf(ConnectionUsable))
            CheckIfConnectionUseable()
        End Set
    End Property

    Dim _WSConnectionType As WSConnectionType
    Public Property WSConnectionType As WSConnectionType
        Get
            Return _WSConnectionType
        End Get
        Set(ByVal Value As WSConnectionType)
            _WSConnectionType = Value
            OnPropertyChanged("WSConnectionType")
        End Set
    End Property

    Dim _skipPingTimer As Boolean = False
    Public Property skipPingTimer As Boolean
        Get
            Return _skipPingTimer
        End Get
        Set(ByVal Value As Boolean)
            _skipPingTimer = Value
            OnPropertyChanged("skipPingTimer")
        End Set
    End Property

    Dim _lastreceivedPing As Double
    Public Property LastReceivedPing As Double Implements IWebsocket.LastReceivedPing
        Get
            Return _lastreceivedPing
        End Get
        Set(ByVal Value As Double)
            _lastreceivedPing = Value
            OnPropertyChanged(NameOf(LastReceivedPing))
        End Set
    End Property

#End Region


#Region "Functions"
    ''' <summary>
    ''' Always returns True. A failed send surfaces only as an exception from
    ''' SendJObjectAfterEncryption, which is not caught here.
    ''' </summary>
    Public Function SendWebSocket(myClient As WebSocketBase, websocketmessage As JObject) As Boolean
        myClient.SendJObjectAfterEncryption(websocketmessage)
        Return True
    End Function

    ''' <summary>
    ''' Same as the overload above, with activeClient as the target.
    ''' </summary>
    Public Function SendWebSocket(websocketmessage As JObject) As Boolean Implements IWebsocket.SendWebSocket
        activeClient.SendJObjectAfterEncryption(websocketmessage)
        Return True
    End Function
#End Region

#Region "PublicFunctions"


    ''' <summary>
    ''' Later posts use newContext; passing Nothing makes connection events fire synchronously on
    ''' whichever thread changes the state.
    ''' </summary>
    Public Sub ChangeSyncContext(newContext As SynchronizationContext)
        Try
            context = newContext
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The flag is set first, so it already reads True while CloseAllConnections runs; exceptions
    ''' from either step are logged and swallowed.
    ''' </summary>
    Public Sub ManuallyClose() Implements IWebsocket.ManuallyClose
        Try
            WasManuallyKilled = True
            CloseAllConnections()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Never throws: a missing wrapper or a failing logger is silently ignored. Unlike LogInfo, it
    ''' adds no GUID prefix.
    ''' </summary>
    Public Sub LogError(ex As Exception)
        Try
            If LogWrapper IsNot Nothing Then
                LogWrapper.LogError(ex)
            End If
        Catch fatalEx As Exception

        End Try
    End Sub


    Public Sub LogInfo(info As String)
        Try
            If LogWrapper IsNot Nothing Then
                ' Each line is prefixed with this instance's GUID, so the logs of several
                ' connections can be told apart.
                LogWrapper.LogInfo($"[{MyGUID}]: {info}")
            End If
        Catch fatalEx As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Update a Observable Collection
    ''' </summary>
    ''' <typeparam name="T">Collection Type</typeparam>
    ''' <param name="myTargetCollection">Target Collection</param>
    ''' <param name="mySourceCollection">Source Collection</param>
    Public Shared Sub UpdateMyCollection(Of T)(ByVal myTargetCollection As ObservableCollection(Of T), ByVal mySourceCollection As ObservableCollection(Of T))
        ' Clearing and then re-adding makes an ObservableCollection target raise one Reset
        ' followed by one Add notification per element. If both arguments are the same instance,
        ' the clear empties the source as well and the result is empty.
        myTargetCollection.Clear()

        For Each element In mySourceCollection
            myTargetCollection.Add(element)
        Next
    End Sub

    ''' <summary>
    ''' Appends without clearing, so existing items stay. Add blocks on a bounded collection that is
    ''' full and throws once adding has been completed.
    ''' </summary>
    Public Shared Sub UpdateMyCollection(Of T)(ByVal myTargetCollection As BlockingCollection(Of T), ByVal mySourceCollection As ObservableCollection(Of T))
        For Each element In mySourceCollection
            myTargetCollection.Add(element)
        Next
    End Sub

    ''' <summary>
    ''' Compresses a string
    ''' </summary>
    ''' <param name="text">String to compress</param>
    ''' <returns>Compressed string</returns>
    Public Shared Function CompressString(text As String) As String
        Return modWebsocket.CompressString(text)
    End Function

    ''' <summary>
    ''' Decompresses a string
    ''' </summary>
    ''' <param name="compressedText">Compressed string</param>
    ''' <returns>Decompressed string</returns>
    Public Shared Function DecompressString(compressedText As String) As String
        Return modWebsocket.DecompressString(compressedText)
    End Function

    ''' <summary>
    ''' Returns an empty string when the key is absent or myData is Nothing: GetValue yields
    ''' Nothing, ToString throws, and the error is logged. Example: for {"a":1} and key "b" the
    ''' result is ""; a nested object comes back as its JSON text.
    ''' </summary>
    Public Function TryReadData(myData As JObject, valueToRead As String) As String
        Dim myReturnString As String = ""
        Try
            myReturnString = myData.GetValue(valueToRead).ToString
        Catch ex As Exception
            LogError(ex)
        End Try
        Return myReturnString
    End Function

    ''' <summary>
    ''' Reads the DescriptionAttribute from the enum member's field by reflection and falls back to
    ''' the member name. The value must be a named member: for an undefined value or a flags
    ''' combination, GetField returns Nothing and the next line throws, uncaught.
    ''' </summary>
    Public Function GetEnumDescription(EnumConstant As [Enum]) As String
        Dim fi As Reflection.FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
        Dim attributes() As ComponentModel.DescriptionAttribute = CType(fi.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), DescriptionAttribute())
        If attributes.Length > 0 Then
            Return attributes(0).Description
        Else
            Return EnumConstant.ToString()
        End If

    End Function

    ''' <summary>
    ''' Routes the update through the property so the change guard and events apply. Handler
    ''' exceptions raised synchronously are logged instead of reaching the caller.
    ''' </summary>
    Protected Sub SetConnectionInformation(input As enumConnectionInformation)
        Try
            ConnectionInformationEnumValue = input
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub
#End Region
End Class
