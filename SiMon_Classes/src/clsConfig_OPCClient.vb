' Describes one OPC connection: an endpoint, an interval, an active flag and two item lists,
' ReadAddrs and WriteAddrs, each item pairing a data point name with a NodeID. The connection is
' identified by SName through IDevOpsChangeable. SetIdentifier ignores its arguments, so the name
' changes only by assigning SName directly. Items notify listeners only when their DK reference is
' assigned; their other properties are plain auto-properties that raise nothing.
Imports CommunityToolkit.Mvvm.ComponentModel
Imports OneOf
Imports OneOf.Types

''' <summary>
''' Klasse für einen OPC-Client (eine OPC-Verbindung)
''' </summary>
Public Class clsConfigOPCClient
    Implements IDevOpsChangeable(Of clsConfigOPCClient)
    Implements IInputOutput

    Public Property EndPoint As String
    Public Property Aktiv As Int32
    Public Property SName As String
    Public Property Bez As String
    Public Property Interval As Int32
    ''' <summary>
    ''' Both lists are created with the instance, so items can be added without a Nothing check
    ''' unless the property itself is reassigned.
    ''' </summary>
    Public Property ReadAddrs As ObjectModel.ObservableCollection(Of clsConfigOPCClientItem) = New ObjectModel.ObservableCollection(Of clsConfigOPCClientItem)
    Public Property WriteAddrs As ObjectModel.ObservableCollection(Of clsConfigOPCClientItem) = New ObjectModel.ObservableCollection(Of clsConfigOPCClientItem)

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigOPCClient).GetIdentifier
        Return SName
    End Function

    ''' <summary>
    ''' Empty: any arguments are ignored and SName keeps its value.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigOPCClient).SetIdentifier
    End Sub

    ''' <summary>
    ''' No property of this class carries a ShallowEqualProperty marker, unlike the Modbus slave.
    ''' </summary>
    Public Function ShallowEquals(other As clsConfigOPCClient) As OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigOPCClient).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigOPCClient).GetDevOpsSaveType
        Return DevOpsSaveType.OPCClients
    End Function
End Class


Public Class clsConfigOPCClientItem
    Inherits ObservableObject
    Public Property DKName As String
    Public Property RefSName As String
    Public Property NodeID As String
    ''' <summary>
    ''' Integer factor defaulting to 1, whereas the Modbus address uses a Double.
    ''' </summary>
    Public Property Faktor As Int32 = 1
    Public Property CycleCountDown As Int32

    Private _dk As clsDataKonfig

    ''' <summary>
    ''' Raises PropertyChanged on every assignment, even when the same object is assigned again.
    ''' </summary>
    Public Property DK As clsDataKonfig
        Get
            Return _dk
        End Get
        Set
            _dk = Value
            OnPropertyChanged(NameOf(DK))
        End Set
    End Property

End Class
