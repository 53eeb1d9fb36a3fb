' Tracks one remote instance's address, identifiers, type and liveness. Each object starts a
' 1-second System.Timers.Timer in its constructor, and every tick counts up. Setting online or
' myHost to True resets the count, so these setters act as heartbeats. Once the count has reached
' 120, the next tick sets online to False, which raises PropertyChanged and OnlineStChanged once.
' Timer ticks run on a thread-pool thread, so both events can arrive off the UI thread.
Imports System.ComponentModel
Imports System.Timers

Public Class clsSiMonInstanz
    Implements INotifyPropertyChanged

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#Region "ExtraEvents"
    Public Event OnlineStChanged As PropertyChangedEventHandler

    Private Sub NotifyOnlineStChanged(Optional info As String = Nothing)
        RaiseEvent OnlineStChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#End Region

    Public Property IPAdresse As String
        Get
            Return _IPAdresse
        End Get
        Set(value As String)
            _IPAdresse = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _IPAdresse As String

    Public Property IdentifierID As String
        Get
            Return _IdentifierID
        End Get
        Set(value As String)
            _IdentifierID = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _IdentifierID As String

    Public Property IdentifierName As String
        Get
            Return _IdentifierName
        End Get
        Set(value As String)
            _IdentifierName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _IdentifierName As String

    Public Property InstType As InstanzTyp
        Get
            Return _InstType
        End Get
        Set(value As InstanzTyp)
            _InstType = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _InstType As InstanzTyp

    Public Enum InstanzTyp
        <Description("Unknown")> _Unknown
        <Description("Host")> _Host
        <Description("Viewer")> _Viewer
        <Description("Simulator")> _Simulator
    End Enum


    Public Property online As Boolean
        Get
            Return _online
        End Get
        Set(value As Boolean)
            ' Any True assignment restarts the timeout, even when the instance is already online;
            ' only a real change of state raises the two events, so repeated heartbeats stay
            ' quiet.
            If value Then
                Me.myTimerCounter = 0
            End If

            Dim bolChanged As Boolean = False
            If _online <> value Then
                bolChanged = True
            End If

            _online = value

            If bolChanged Then
                NotifyPropertyChanged()
                NotifyOnlineStChanged()
            End If
        End Set
    End Property
    Private _online As Boolean = False

    Public Property myHost As Boolean
        Get
            Return _myHost
        End Get
        Set(value As Boolean)
            ' Unlike online, myHost notifies on every assignment, and a True value restarts the
            ' timeout without changing online.
            If value Then
                Me.myTimerCounter = 0
            End If

            _myHost = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private _myHost As Boolean = False

    ''' <summary>
    ''' Timer and Options
    ''' </summary>
    ''' <remarks></remarks>
    Private myTimerInstanz As New Timers.Timer
    Private myTimerCounter As Integer = 0
    Public Sub New()
        Try
            myTimerInstanz.Interval = 1000
            AddHandler myTimerInstanz.Elapsed, AddressOf mytimer_tick
            myTimerInstanz.Start()
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Trace: after a reset to 0, ticks 1 to 120 raise the counter to 120, and the next tick, about
    ''' 121 seconds after the last heartbeat, sets online False. Later ticks assign False again
    ''' without raising events, and the counter stays at 120 until the next heartbeat.
    ''' </summary>
    Private Sub mytimer_tick(sender As Object, e As EventArgs)
        Try
            If myTimerCounter < 120 Then
                System.Threading.Interlocked.Increment(myTimerCounter)             '60 -> entspricht einer Minute
            Else
                online = False
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
