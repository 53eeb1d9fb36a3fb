' Configuration records for KNX and Modbus connections. Each record can give a string key, report
' which DevOps save type it belongs to, and compare itself with another instance through
' ShallowCompareHelper. A KNX data point holds a type string that is split into main and sub
' numbers when it is assigned. It refers to a network and a data configuration both by name
' (refNet, refDK) and by object (myKNXNet, myDK). A Modbus master owns read and write item lists,
' and the read items build on the shared item base, whose key is RefSName. The
' ShallowEqualProperty markers tag which properties go to the comparison; names, counters, object
' references and the address lists carry none.
Imports SiMon_Classes.CSharp
Imports Newtonsoft.Json
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Newtonsoft.Json.Linq
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
''' <summary>
''' One KNX group address bound to a data configuration. It derives from ObservableObject, but its
''' properties are plain auto-properties, so setting them raises no change notification.
''' </summary>
Public Class clsConfigKNXData
    Inherits ObservableObject
    Implements IDevOpsChangeable(Of clsConfigKNXData)
    Implements IInputOutput

    ''' <summary>
    ''' This is excluded from XML only. Without JsonIgnore, Newtonsoft still writes this object into
    ''' JSON, unlike myDK below.
    ''' </summary>
    <XMLIgnore>
    Public Property myKNXNet As clsConfigKNXNet

    <XMLIgnore>
    <JsonIgnore>
    Public Property myDK As clsDataKonfig
    <CSharp.ShallowEqualProperty>
    Public Property address As String
    <CSharp.ShallowEqualProperty>
    Public Property KNXTyp_main As Int32
    <CSharp.ShallowEqualProperty>
    Public Property KNXTyp_sub As Int32
    <CSharp.ShallowEqualProperty>
    Public Property KNXTyp As String
        Get
            KNXTyp = _KNXTyp
        End Get
        Set(value As String)
            _KNXTyp = value
            ' Setting the string also fills KNXTyp_main and KNXTyp_sub: "9.001" gives 9 and 1.
            ' Text without a dot, or text starting with one such as ".5", leaves both numbers as
            ' they were. A part that fails to parse, as in "x.1", is set to 0 by TryParse.
            Dim start = value.IndexOf(".")
            If start > 0 Then
                Int32.TryParse(value.Substring(0, start), _KNXTyp_main)
                Int32.TryParse(value.Substring(start + 1), _KNXTyp_sub)
            End If

        End Set
    End Property
    Dim _KNXTyp As String

    Public Property refNet As String
    <CSharp.ShallowEqualProperty>
    Public Property refDK As String
    <CSharp.ShallowEqualProperty>
    Public Property doRequest As Int32
    ''' <summary>
    ''' The key joins refDK, refNet, address and both type numbers with "#~#~#". For refDK "A",
    ''' refNet "N", address "1/2/3" and type "9.001" it gives "A#~#~#N#~#~#1/2/3#~#~#9#~#~#1", so
    ''' reassigning KNXTyp changes the key.
    ''' </summary>
    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return $"{refDK}#~#~#{refNet}#~#~#{address}#~#~#{KNXTyp_main}#~#~#{KNXTyp_sub}"
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        'Everything done in the Getter
    End Sub

    ''' <summary>
    ''' Hands both instances to ShallowCompareHelper, which returns either True or an
    ''' UnequalPropertyValueInfo.
    ''' </summary>
    Public Function ShallowEquals(other As clsConfigKNXData) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigKNXData).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigKNXData)(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.KNXData
    End Function
End Class

''' <summary>
''' One KNX/IP connection, keyed by sname. ipTyp holds tunneling (0) or router (1), and the untyped
''' myKNXconnection field is kept out of XML.
''' </summary>
Public Class clsConfigKNXNet
    Implements IDevOpsChangeable(Of clsConfigKNXNet)
    Implements IInputOutput

    <XMLIgnore>
    Public myKNXconnection As Object
    <CSharp.ShallowEqualProperty>
    Public Property localIP As String
    <CSharp.ShallowEqualProperty>
    Public Property interval As Int32
    Public Property counter As Int32
    Public Property sname As String
    <CSharp.ShallowEqualProperty>
    Public Property ip As String
    <CSharp.ShallowEqualProperty>
    Public Property port As Int32
    <CSharp.ShallowEqualProperty>
    Public Property ipTyp As KNXipTyp
    Public Enum KNXipTyp
        tunneling = 0
        router = 1
    End Enum
    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return sname
    End Function

    ''' <summary>
    ''' Takes the first value as the new sname. A missing or empty array leaves sname untouched, and
    ''' any further values are ignored.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        sname = identifierValues(0)
    End Sub

    Public Function ShallowEquals(other As clsConfigKNXNet) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigKNXNet).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigKNXNet)(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.KNXNet
    End Function
End Class

''' <summary>
''' A Modbus master keyed by SName. Its read and write item lists are created with the instance, so
''' they start empty rather than Nothing.
''' </summary>
Public Class clsConfigNModBusMaster
    Implements IInputOutput
    Implements IDevOpsChangeable(Of clsConfigNModBusMaster)

    <CSharp.ShallowEqualProperty>
    Public Property IPadresse As String
    <CSharp.ShallowEqualProperty>
    Public Property Port As Integer
    <CSharp.ShallowEqualProperty>
    Public Property Aktiv As Integer
    Public Property SName As String
    <CSharp.ShallowEqualProperty>
    Public Property Bez As String
    <CSharp.ShallowEqualProperty>
    Public Property Interval As Integer
    <CSharp.ShallowEqualProperty>
    Public Property RegDataFormat As ModbusDataFormat
    <CSharp.ShallowEqualProperty>
    Public Property CrossRegDataFormat As ModbusDataFormat
    <CSharp.ShallowEqualProperty>
    Public Property SlaveId As Integer
    Public Property ReadAddrs As New ObservableCollection(Of clsConfigNModBusReadAddr)
    Public Property WriteAddrs As New ObservableCollection(Of clsConfigNModBusWriteAddr)

    Public Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return SName
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return
        SName = identifierValues(0)
    End Sub

    Public Function ShallowEquals(other As clsConfigNModBusMaster) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigNModBusMaster).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigNModBusMaster)(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.ModbusMaster
    End Function
End Class

''' <summary>
''' Settings shared by Modbus read items and their base; Faktor is 1 unless assigned otherwise.
''' </summary>
Public Class clsConfigNModbusItem
    Implements IDevOpsChangeable(Of clsConfigNModbusItem)

    <CSharp.ShallowEqualProperty>
    Public Property DKNames As String
    Public Property RefSName As String
    <CSharp.ShallowEqualProperty>
    Public Property FuncType As ModbusFunctionType
    <CSharp.ShallowEqualProperty>
    Public Property DataType As ModbusDataType
    <CSharp.ShallowEqualProperty>
    Public Property StartAddress As Integer
    <CSharp.ShallowEqualProperty>
    Public Property NumberOfPoints As Integer
    <CSharp.ShallowEqualProperty>
    Public Property RegDataFormat As ModbusDataFormat
    <CSharp.ShallowEqualProperty>
    Public Property CrossRegDataFormat As ModbusDataFormat
    <CSharp.ShallowEqualProperty>
    Public Property SlaveId As Integer
    <CSharp.ShallowEqualProperty>
    Public Property Faktor As Double = 1
    ''' <summary>
    ''' The key is RefSName, but SetIdentifier below is empty, so only a direct assignment to
    ''' RefSName changes the key.
    ''' </summary>
    Function GetIdentifier() As String Implements IDevOpsChangeable.GetIdentifier
        Return RefSName
    End Function

    Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable.SetIdentifier

    End Sub

    Function ShallowEquals(other As clsConfigNModbusItem) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigNModbusItem).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Of clsConfigNModbusItem)(Me, other)
    End Function

    Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable.GetDevOpsSaveType
        Return DevOpsSaveType.ModbusItem
    End Function
End Class

''' <summary>
''' A read item that adds Cyclesinterval. It inherits ModbusItem as its save type along with the
''' base comparison, and Cyclesinterval carries no ShallowEqualProperty marker.
''' </summary>
Public Class clsConfigNModBusReadAddr
    Inherits clsConfigNModbusItem
    Public Property Cyclesinterval As Integer
End Class

