' Defines change-notifying records for web schemas and system values, and adapts them to a shared
' identify, compare and save contract. Every property setter raises PropertyChanged. Identity maps
' to a name-like field, and comparison goes to ShallowCompareHelper, whose attribute markers flag
' the content properties. The save type comes from the class, and for system values it also
' depends on the identifier. The base class holds the shared value fields. Its two concrete
' subclasses differ only in how they identify and classify themselves.
Imports System.ComponentModel

Public Class clsWWWSchema
    Implements INotifyPropertyChanged, IDevOpsChangeable(Of clsWWWSchema)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The default argument is vbNullString, which is Nothing. By INotifyPropertyChanged
    ''' convention, a null property name tells listeners that all properties may have changed, so
    ''' every setter here signals a full refresh rather than naming itself.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional info As String = vbNullString)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private m_ID As Long
    Private m_sName As String
    Private m_bHTML As String
    Private m_bez As String

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsWWWSchema).GetIdentifier
        Return Me.sName
    End Function

    ''' <summary>
    ''' Only the first value is used, and any extras are ignored. A Nothing or empty array leaves
    ''' the name unchanged.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsWWWSchema).SetIdentifier

        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        Me.sName = identifierValues(0)

    End Sub

    ''' <summary>
    ''' The result is either True or a description of the first differing property, as built by
    ''' ShallowCompareHelper.
    ''' </summary>
    Public Function ShallowEquals(other As clsWWWSchema) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsWWWSchema).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    ''' <summary>
    ''' Every web schema is classified as HTML, whatever its contents.
    ''' </summary>
    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsWWWSchema).GetDevOpsSaveType
        Return DevOpsSaveType.HTML
    End Function

    Public Property ID As Long
        Get
            Return Me.m_ID
        End Get
        Set(value As Long)
            Me.m_ID = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property sName As String
        Set(value As String)
            Me.m_sName = value
            NotifyPropertyChanged()
        End Set
        Get
            Return Me.m_sName
        End Get
    End Property

    <ShallowEqualProperty(True, True)>
    Public Property bHTML As String
        Get
            Return Me.m_bHTML
        End Get
        Set(value As String)
            Me.m_bHTML = value
            NotifyPropertyChanged()
        End Set
    End Property

    <ShallowEqualProperty(True, False)>
    Public Property bez As String
        Get
            Return Me.m_bez
        End Get
        Set(value As String)
            Me.m_bez = value
            NotifyPropertyChanged()
        End Set
    End Property

End Class

''' <summary>
''' Subclasses inherit ID, BEZ, WERTTEXT, WERTNR and IsCrypted. The two string fields start as empty
''' strings rather than Nothing.
''' </summary>
Public MustInherit Class clsXNSystemBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(Optional info As String = vbNullString)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private m_ID As Long
    Private m_BEZ As String = ""
    Private m_WERTTEXT As String = ""
    Private m_WERTNR As Long

    Public Property ID As Long
            Get
            Return Me.m_ID
        End Get
            Set(value As Long)
            Me.m_ID = value
            NotifyPropertyChanged()
        End Set
        End Property

    Public Property BEZ As String
            Get
            Return Me.m_BEZ
            End Get
            Set(value As String)
            Me.m_BEZ = value
            NotifyPropertyChanged()
            End Set
        End Property

   <ShallowEqualProperty(True, True)>
    Public Property WERTTEXT As String
            Get
            Return Me.m_WERTTEXT
            End Get
            Set(value As String)
            Me.m_WERTTEXT = value
            NotifyPropertyChanged()
            End Set
        End Property

    Public Property WERTNR As Long
            Get
            Return Me.m_WERTNR
            End Get
            Set(value As Long)
            Me.m_WERTNR = value
            NotifyPropertyChanged()
            End Set
        End Property

    Private _IsCrypted As Boolean = False
    Public Property IsCrypted As Boolean
            Get
                Return _IsCrypted
            End Get
            Set(value As Boolean)
                _IsCrypted = value
                NotifyPropertyChanged()
            End Set
        End Property

    ''' <summary>
    ''' MemberwiseClone copies every field, including the PropertyChanged backing delegate, so the
    ''' clone notifies the same subscribers. DirectCast throws InvalidCastException unless the
    ''' instance is actually a clsXNSystem.
    ''' </summary>
    Function Clone() As clsXNSystem
        Return DirectCast(Me.MemberwiseClone(), clsXNSystem)
    End Function
End Class
Public Class clsXNSystem
    Inherits clsXNSystemBase
    Implements IDevOpsChangeable(Of clsXNSystem)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The ID is assigned through the property, which raises PropertyChanged. No handler can be
    ''' attached yet, so nothing is notified.
    ''' </summary>
    Public Sub New(id As Long)
        Me.ID = id
    End Sub

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsXNSystem).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        Me.BEZ = identifierValues(0)
    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsXNSystem).GetIdentifier
        Return Me.BEZ
    End Function

    Public Function ShallowEquals(other As clsXNSystem) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsXNSystem).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function


    ''' <summary>
    ''' The identifier is compared ignoring case. For example, "MacroCode" gives CommonMacroCode,
    ''' while "Macros" or an empty BEZ gives XNSystem.
    ''' </summary>
    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsXNSystem).GetDevOpsSaveType
        If Not String.IsNullOrWhiteSpace(Me.BEZ) AndAlso String.Equals(Me.BEZ, "macrocode", StringComparison.InvariantCultureIgnoreCase) Then
            Return DevOpsSaveType.CommonMacroCode
        Else
            Return DevOpsSaveType.XNSystem
        End If
    End Function
End Class

Public Class clsXNSystemHistory
    Inherits clsXNSystemBase
    Implements IDevOpsChangeable(Of clsXNSystemHistory)

    ''' <summary>
    ''' There is no guard here, so callers must pass at least one value. A Nothing array raises
    ''' NullReferenceException, and an empty one raises IndexOutOfRangeException.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsXNSystemHistory).SetIdentifier

        Me.BEZ = identifierValues(0)

    End Sub

    ''' <summary>
    ''' History entries are always saved as XNSystemHistory, whatever their BEZ.
    ''' </summary>
    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsXNSystemHistory).GetDevOpsSaveType
        Return DevOpsSaveType.XNSystemHistory
    End Function

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsXNSystemHistory).GetIdentifier
        Return Me.BEZ
    End Function

    Public Function ShallowEquals(other As clsXNSystemHistory) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsXNSystemHistory).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function
End Class
