' Carries a correlation record for a callback: each new instance takes a fresh GUID string as
' CallBackID, and a result can be stored in ReturnValue, which like CallBackID raises
' PropertyChanged, while Info and Tag change silently. UsedVonDate and UsedBisDate are plain
' timestamps that stay Date.MinValue until set.
Option Strict On
Option Explicit On
Option Infer Off


Imports System.ComponentModel
Imports System.Threading

Public Class clsCallBackHandler
    Implements INotifyPropertyChanged

#Region "public Code"
    Public Property CallBackID As String
        Get
            Return m_CallBackID
        End Get
        Set(value As String)
            m_CallBackID = value
            NotifyPropertyChanged("CallBackID")
        End Set
    End Property
    Public Property ReturnValue As Object
        Get
            Return m_ReturnValue
        End Get
        Set(value As Object)
            m_ReturnValue = value
            NotifyPropertyChanged("ReturnValue")
        End Set
    End Property
    Public Property Info As String
        Get
            Return m_Info
        End Get
        Set(value As String)
            m_Info = value
        End Set
    End Property
    Public Property Tag As Object
        Get
            Return m_Tag
        End Get
        Set(value As Object)
            m_Tag = value
        End Set
    End Property
    Public Event PropertyChanged As PropertyChangedEventHandler _
    Implements INotifyPropertyChanged.PropertyChanged
#End Region

    ''' <summary>
    ''' Gibt den Zeitpunkt an, wann die ID Erstmalig verwendet wurde (wenn nicht Leer dann ist schon in einem Lock Block verwendet gewesen).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UsedVonDate As Date
        Get
            Return _usedVonDate
        End Get
        Set(value As Date)
            _usedVonDate = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Zeitpunkt an, wann die ID Letzmalig aus der Liste entnommen wurde
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UsedBisDate As Date
        Get
            Return _usedBisDate
        End Get
        Set(value As Date)
            _usedBisDate = value
        End Set
    End Property

#Region "private Code"
    Private m_CallBackID As String
    Private m_ReturnValue As Object
    Private m_Info As String
    Private m_Tag As Object

    Private _usedVonDate As Date
    Private _usedBisDate As Date

    Public Shared GuidGenLock As New Object

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Creates the GUID while holding the shared GuidGenLock; a timeout of -1 makes TryEnter wait
    ''' indefinitely, and gotLock records whether the lock was taken.
    ''' </summary>
    Public Shared Function GuidGenFunction() As String

        GuidGenFunction = ""

        Dim gotLock As Boolean = False
        Try

            Monitor.TryEnter(GuidGenLock, -1, gotLock)

            GuidGenFunction = Guid.NewGuid.ToString

            ' Released right after generation; the Finally check on IsEntered exits again only
            ' when an exception struck before this line, so the lock is not left held.
            If gotLock = True Then Monitor.Exit(GuidGenLock)

        Catch ex As Exception
            ' On failure the exception goes to LogError and the function returns the empty string
            ' assigned at the start.
            LogError(ex, True)
        Finally
            If Monitor.IsEntered(GuidGenLock) = True Then Monitor.Exit(GuidGenLock)
        End Try

    End Function

    Public Sub New()
        ' Every handler gets its ID at construction, so CallBackID is set, and PropertyChanged
        ' raised, before any caller can subscribe.
        Me.CallBackID = GuidGenFunction()
    End Sub

#End Region

End Class
