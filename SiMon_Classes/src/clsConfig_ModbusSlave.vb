' Configures one Modbus slave (port, data formats, unit IDs, active flag) together with DKAddrs.
' DKAddrs is a list of clsConfigNModbusDKAddr entries, each giving the function type, data type,
' start address, point count, unit ID and factor for one data point. Through IDevOpsChangeable the
' slave is identified and renamed by SName. ShallowEquals hands the comparison to
' ShallowCompareHelper, which skips the properties marked ShallowEqualProperty(ignore:=True).
Imports OneOf
Imports OneOf.Types

''' <summary>
''' Klasse für einen Modbus-Slave
''' </summary>
Public Class clsConfigNModbusSlave 
    Implements IDevOpsChangeable(Of clsConfigNModbusSlave)
    Implements IInputOutput

    ''' <summary>
    ''' Not marked ignore, so unlike Bez or Port it is left to ShallowCompareHelper whether the
    ''' address list takes part in a comparison.
    ''' </summary>
    Public Property DKAddrs As New ObjectModel.ObservableCollection(Of clsConfigNModbusDKAddr)

    Public Property SName As String  

    <ShallowEqualProperty(ignore:=True)>
    Public Property Bez As String
    
    <ShallowEqualProperty(ignore:=True)>
    Public Property Port As Int32
    
    <ShallowEqualProperty(ignore:=True)>
    Public Property RegDataFormat As ModbusDataFormat
    
    <ShallowEqualProperty(ignore:=True)>
    Public Property CrossRegDataFormat As ModbusDataFormat
    
    <ShallowEqualProperty(ignore:=True)>
    Public Property UnitIDs As String 'Kommaseparierte Liste
    
    <ShallowEqualProperty(ignore:=True)>
    Public Property Aktiv As Int32

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigNModbusSlave).GetIdentifier
        Return SName
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigNModbusSlave).SetIdentifier
        ' Nothing or an empty array leaves SName unchanged; only the first value is used and any
        ' further values are ignored.
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then
            Exit Sub
        End If
        SName = identifierValues(0)
    End Sub

    ''' <summary>
    ''' Bound to IDevOpsChangeable(Of T).ShallowEquals; the ShallowEqualProperty markers above decide
    ''' which properties take part.
    ''' </summary>
    Public Function ShallowEquals(other As clsConfigNModbusSlave) As OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigNModbusSlave).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(me,other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigNModbusSlave).GetDevOpsSaveType
        Return DevOpsSaveType.ModbusSlave
    End Function
End Class

Public Class clsConfigNModbusDKAddr
    Public Property DKName As String
    Public Property RefSName As String
    Public Property FuncType As ModbusFunctionType
    Public Property DataType As ModbusDataType
    Public Property StartAddress As Int32
    Public Property NumberOfPoints As Int32
    Public Property RegDataFormat As ModbusDataFormat
    Public Property CrossRegDataFormat As ModbusDataFormat
    Public Property UnitID As Int32
    ''' <summary>
    ''' Defaults to 1.0 when no other value is assigned.
    ''' </summary>
    Public Property Faktor As Double = 1.0
End Class
