' Models S7 adapter configuration as a tree: a clsConfigS7Base holds WriteConfigs and ReadConfigs,
' and each clsConfigS7ReadMainConfig holds ReadSubConfigs. Every Parent back-reference is marked
' XmlIgnore, so after the tree is rebuilt from XML these links are Nothing until
' SetS7ConfigParents walks the tree and restores them. Nearly every setter stores its value and
' raises PropertyChanged with the accessor name minus its "set_" prefix, without checking whether
' the value changed. Whether an adapter or a read block should be active is derived bottom-up by
' the ShouldBeAktiv methods from the istAktiv flags of its children.
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq
Imports OneOf
Imports OneOf.Types
''' <summary>
''' Konfiguration für einen S7-Adapter
''' </summary>
Public Class clsConfigS7Base
    Implements IDevOpsChangeable(Of clsConfigS7Base)
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised by NotifyPropertyChanged from every setter except MyGuid's; listeners receive the
    ''' plain property name such as "Rack".
    ''' </summary>
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public fields rather than properties, created with the instance; ShouldBeAktiv and
    ''' SetS7ConfigParents enumerate both, and SetS7ConfigParents throws if either has been set to
    ''' Nothing.
    ''' </summary>
    Public ReadConfigs As New ObjectModel.ObservableCollection(Of clsConfigS7ReadMainConfig)
    Public WriteConfigs As New ObjectModel.ObservableCollection(Of clsConfigS7WriteConfig)


    ''' <summary>
    ''' Accepts either a property name or an accessor name. The ordinal "set_" check turns
    ''' "set_Slot" into "Slot", while a name without the prefix, or Nothing, passes unchanged.
    ''' Nothing in PropertyChangedEventArgs tells bindings that all properties changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        If info IsNot Nothing AndAlso info.StartsWith("set_", StringComparison.Ordinal) Then info = info.Substring(4)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(info))
    End Sub


    ''' <summary>
    ''' Each instance starts with a fresh GUID string; assigning MyGuid replaces it without raising
    ''' PropertyChanged.
    ''' </summary>
    Private _MyGuid As String = Guid.NewGuid.ToString

    Public Property MyGuid As String
        Get
            Return _MyGuid
        End Get
        Set(ByVal value As String)

            _MyGuid = value

        End Set
    End Property

    Private _IP As String
    Public Property IP As String
        Get
            Return _IP
        End Get
        Set(ByVal value As String)
            _IP = value
            ' Inside a setter GetCurrentMethod.Name is the accessor name "set_IP"; NotifyPropertyChanged
            ' removes the prefix, so the event reports "IP". The same holds for every setter in this file.
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property
    Private _Rack As Integer
    Public Property Rack() As Integer
        Get
            Return _Rack
        End Get
        Set(ByVal value As Integer)
            _Rack = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _Slot As Integer
    Public Property Slot As Integer
        Get
            Return _Slot
        End Get
        Set(ByVal value As Integer)
            _Slot = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _ReadInterval As Integer
    Public Property ReadInterval As Integer
        Get
            Return _ReadInterval
        End Get
        Set(ByVal value As Integer)
            _ReadInterval = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property


    Private _istAktiv As Integer
    ''' <summary>
    ''' ShouldBeAktiv reads this stored flag only on its error path; on the normal path activity
    ''' comes from the children.
    ''' </summary>
    Public Property istAktiv As Integer
        Get
            Return _istAktiv
        End Get
        Set(ByVal value As Integer)
            _istAktiv = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property


    Private _ID As Long
    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(ByVal value As Long)
            _ID = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _sName As String
    Public Property sName As String
        Get
            Return _sName
        End Get
        Set(ByVal value As String)
            _sName = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    ''' <summary>
    ''' Gibt zurück, ob der Datensatz aktiv sein sollte oder nicht.
    ''' </summary>
    Public Function ShouldBeAktiv() As Boolean
        ' Activity is derived from the children: True as soon as one write config has istAktiv = 1
        ' or one read main config reports ShouldBeAktiv, otherwise False. Example: no write
        ' configs and one read block whose sub configs have istAktiv 0 and 1 gives True. Empty
        ' collections give False even when this adapter's istAktiv = 1, and istAktiv = 2 on a
        ' write config does not count.
        Try
            If WriteConfigs.Where(Function(x) x.istAktiv = 1).Count > 0 OrElse
                ReadConfigs.Where(Function(x) x.ShouldBeAktiv).Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            LogError(ex, True)
        End Try
        ' Reached only when evaluating the children throws, for instance on a Nothing element; the
        ' stored flag is then the fallback, and any non-zero value means active.
        Return _istAktiv <> 0
    End Function

    ''' <summary>
    ''' Maps an S7 type to its byte count: Bit, Byte and Char take 1, Int and Word take 2, DInt,
    ''' DWord and Real take 4. Counter, Time and any unlisted value give 0, so a 0 result does not
    ''' tell these types apart from an unknown one.
    ''' </summary>
    Public Shared Function GetSizeByS7Type(myType As S7Types) As Integer
        Try
            Select Case myType
                Case S7Types._Bit
                    ' A single bit is still counted as a whole byte.
                    Return 1
                Case S7Types._Byte
                    Return 1
                Case S7Types._Char
                    Return 1
                Case S7Types._Counter
                    Return 0
                Case S7Types._DInt
                    Return 4
                Case S7Types._DWord
                    Return 4
                Case S7Types._Int
                    Return 2
                Case S7Types._Real
                    Return 4
                Case S7Types._Time
                    Return 0
                Case S7Types._Word
                    Return 2
                Case Else
                    Return 0
            End Select

        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Function

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigS7Base).GetIdentifier
        Return sName
    End Function

    ''' <summary>
    ''' Left empty: the identifier cannot be changed through this interface, so sName keeps its
    ''' value.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigS7Base).SetIdentifier

    End Sub

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigS7Base).GetDevOpsSaveType
        ' Assigning to the function name sets the return value in VB.
        GetDevOpsSaveType = DevOpsSaveType.S7
    End Function

    ''' <summary>
    ''' Bound to IDevOpsChangeable(Of T).ShallowEquals like GetIdentifier and GetDevOpsSaveType.
    ''' </summary>
    Public Function ShallowEquals(other As clsConfigS7Base) As OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigS7Base).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    ''' <summary>
    ''' Must run after the tree is deserialized or otherwise assembled, because the XmlIgnore'd
    ''' Parent links are not restored automatically. For each adapter it first links every read main
    ''' config and its sub configs, then every write config. A Nothing input or a Nothing element
    ''' throws.
    ''' </summary>
    Public Shared Sub SetS7ConfigParents(input As ObjectModel.ObservableCollection(Of clsConfigS7Base))
        For Each Item In input
            SetS7ReadConfigParent(Item)
            SetS7WriteConfigParent(Item)
        Next
    End Sub

    Private Shared Sub SetS7WriteConfigParent(input As clsConfigS7Base)

        For Each MyWC In input.WriteConfigs
            ' Overwrites any existing Parent, so repeating the walk is harmless; each assignment
            ' also raises PropertyChanged on the write config.
            MyWC.Parent = input
        Next
    End Sub

    Private Shared Sub SetS7ReadConfigParent(input As clsConfigS7Base)
        For Each MyRF As clsConfigS7ReadMainConfig In input.ReadConfigs
            MyRF.Parent = input
            ' Sub configs point to their read main config, not to the adapter; the adapter is
            ' reached through that config's own Parent.
            SetS7SubReadParent(MyRF)
        Next
    End Sub

    Private Shared Sub SetS7SubReadParent(input As clsConfigS7ReadMainConfig)
        For Each MyRF As clsConfigS7ReadSubConfig In input.ReadSubConfigs
            MyRF.Parent = input
        Next
    End Sub

End Class


''' <summary>
''' One address an adapter writes, given by DB number, Position, BitPosition and S7 type; Parent
''' links back to the owning adapter once SetS7ConfigParents has run.
''' </summary>
Public Class clsConfigS7WriteConfig
    Implements ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Passes the write config itself and is raised only through RaiseDKChanged.
    ''' </summary>
    Public Event DoSome(MyRef As clsConfigS7WriteConfig)

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        If info IsNot Nothing AndAlso info.StartsWith("set_", StringComparison.Ordinal) Then info = info.Substring(4)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Has the PropertyChangedEventHandler signature, so it can be attached to another object's
    ''' PropertyChanged event. Sender and e are ignored, so DoSome subscribers learn only which
    ''' write config was affected.
    ''' </summary>
    Public Sub RaiseDKChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        RaiseEvent DoSome(Me)
    End Sub


    ''' <summary>
    ''' Verbindung zum "übergeordneten" S7-Adapter (Organisation)
    ''' </summary>
    <XmlIgnore>
    Public Property Parent As clsConfigS7Base
        Get
            Return _Parent
        End Get
        Set
            _Parent = Value
            ' Assigning Parent, as SetS7ConfigParents does, also raises PropertyChanged for
            ' "Parent".
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property
    <XmlIgnore>
    Private _Parent As clsConfigS7Base
    ''' <summary>
    ''' Holds a direct object reference while refDKsName holds a name; nothing in this class keeps
    ''' the two in step.
    ''' </summary>
    Public Property realDKRef As clsDataKonfig
        Get
            Return _realDKRef
        End Get
        Set(ByVal value As clsDataKonfig)
            _realDKRef = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property
    Private _realDKRef As clsDataKonfig
    Private _DBNumber As Integer
    Public Property DBNumber() As Integer
        Get
            Return _DBNumber
        End Get
        Set(ByVal value As Integer)
            _DBNumber = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _Position As Integer
    Public Property Position() As Integer
        Get
            Return _Position
        End Get
        Set(ByVal value As Integer)
            _Position = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _BitPosition As Integer
    Public Property BitPosition As Integer
        Get
            Return _BitPosition
        End Get
        Set(ByVal value As Integer)
            _BitPosition = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _Typ As S7Types
    Public Property Typ As S7Types
        Get
            Return _Typ
        End Get
        Set(ByVal value As S7Types)
            _Typ = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property


    Private _refDKsName As String
    Public Property refDKsName() As String
        Get
            Return _refDKsName
        End Get
        Set(ByVal Value As String)
            _refDKsName = Value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)

        End Set
    End Property

#Region "Zusätzlich für die Datenbankanbindung"

    Private _istAktiv As Integer
    ''' <summary>
    ''' Only exactly 1 makes the parent adapter's ShouldBeAktiv return True; other non-zero values
    ''' do not.
    ''' </summary>
    Public Property istAktiv As Integer
        Get
            Return _istAktiv
        End Get
        Set(ByVal value As Integer)
            _istAktiv = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property


    Private _ID As Long
    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(ByVal value As Long)
            _ID = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property


    Private _refsName As String
    Public Property refsName As String
        Get
            Return _refsName
        End Get
        Set(ByVal value As String)
            _refsName = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

#End Region
End Class

''' <summary>
''' A read block: one DB number with a BufferSize plus the ReadSubConfigs it owns. Parent links to
''' the adapter, and the sub configs link back here, both set by SetS7ConfigParents.
''' </summary>
Public Class clsConfigS7ReadMainConfig
    Implements ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        If info IsNot Nothing AndAlso info.StartsWith("set_", StringComparison.Ordinal) Then info = info.Substring(4)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(info))
    End Sub


    <XmlIgnore>
    Public Property Parent As clsConfigS7Base
        Get
            Return _Parent
        End Get
        Set
            _Parent = Value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property
    <XmlIgnore>
    Private _Parent As clsConfigS7Base

    ''' <summary>
    ''' Beinhaltet die Adressen die effektiv bei den 
    ''' einzelnen Führungsgröße abgelegt werden
    ''' </summary>
    Public ReadSubConfigs As ObjectModel.ObservableCollection(Of clsConfigS7ReadSubConfig) = _
        New ObjectModel.ObservableCollection(Of clsConfigS7ReadSubConfig)

    Private _DBNumber As Integer
    Public Property DBNumber() As Integer
        Get
            Return _DBNumber
        End Get
        Set(ByVal value As Integer)
            _DBNumber = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _BufferSize As Integer
    Public Property BufferSize As Integer
        Get
            Return _BufferSize
        End Get
        Set(ByVal value As Integer)
            _BufferSize = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

#Region "Zusätzlich für die Datenbankanbindung"

    Private _istAktiv As Integer
    ''' <summary>
    ''' Not consulted by the adapter's ShouldBeAktiv, which calls this block's ShouldBeAktiv
    ''' instead; this flag matters only on that method's error path.
    ''' </summary>
    Public Property istAktiv As Integer
        Get
            Return _istAktiv
        End Get
        Set(ByVal value As Integer)
            _istAktiv = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    ''' <summary>
    ''' Gibt zurück, ob der Datensatz aktiv sein sollte oder nicht.
    ''' </summary>
    Public Function ShouldBeAktiv() As Boolean
        Try
            ' True when at least one sub config has istAktiv = 1, otherwise False; an empty
            ' ReadSubConfigs gives False regardless of this block's istAktiv. Example: sub flags
            ' 0, 0, 1 give True, and that single True also makes the parent adapter active.
            If ReadSubConfigs.Where(Function(x) x.istAktiv = 1).Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            LogError(ex, True)
        End Try
        ' Fallback reached only when the query throws; any non-zero stored flag then counts as
        ' active.
        Return _istAktiv <> 0
    End Function

    Private _ID As Long
    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(ByVal value As Long)
            _ID = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

    Private _refsName As String
    Public Property refsName As String
        Get
            Return _refsName
        End Get
        Set(ByVal value As String)
            _refsName = value
            NotifyPropertyChanged(Reflection.MethodBase.GetCurrentMethod.Name)
        End Set
    End Property

#End Region

End Class
