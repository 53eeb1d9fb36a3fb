Imports System.ComponentModel
Imports System.Data.Common

''' <summary>
''' Members take the numbers 0 to 29 in declaration order, so inserting one shifts the number of
''' every member after it.
''' </summary>
Public Enum DevOpsSaveType
    Datakonfigs
    XAML
    HTML
    Images
    Users
    Formulas
    FilterIN
    Exports
    XNSystem
    XNSystemHistory
    CommonMacroCode
    BasicUDP
    HostWebSocketConnector
    CMICGIData
    CMICGINet
    KNXData
    KNXNet
    ModbusMaster
    ModbusSlave
    ModbusItem
    OPCClients
    BACNetProperty
    BACNetServerProperty
    BACNetTransport
    BeckhoffNet
    REST_API_Classes
    REST_API_Methods
    NeuralNet
    TallenorCalc
    S7
End Enum

''' <summary>
''' Period a data point's values are aggregated to; stored as its number.
''' </summary>
Public Enum DataKonfigTimeperiod
    NoTimePeriod = 0
    Second = 1
    Minute = 2
    Minutes5 = 3
    Minutes15 = 4
    Hour = 5
    Day = 6
    Month = 7
    Year = 8
    ''' <summary>
    ''' Seconds30 is 9, placed after Year, so the numbers do not follow period length; sorting by
    ''' value would rank 30 seconds as longer than a year.
    ''' </summary>
    Seconds30 = 9
End Enum

''' <summary>
''' unknown is 0, so a field of this type left at its default reads as unknown.
''' </summary>
Public Enum enumDBType
    unknown = 0
    firebird = 1
    sqlserver = 2
End Enum

Public Enum DBConnectionType
    ConfigConnection
    DataConnection
End Enum

Public Enum enumParseType
    dontParse
    stringParse
    intParse
    longParse
    doubleParse
End Enum

''' <summary>
''' Low is 1; clsHostLogin sends all of its connection and login progress messages with this
''' priority.
''' </summary>
Public Enum MessagePriority
    None
    Low
    Norm
    [Default]
    info
End Enum

Public Enum HostInstanceStatus
    NotConfigured
    ReadyToConfigure
    ConfigurationInProgress
    ReadyToStart
    Running
    Stopping
    Failed
End Enum

Public Enum UserProfileType
    User
    Group
    ''' <summary>
    ''' Only remoteHost makes clsHostLogin.TryLoginAsync connect through the router; User and Group
    ''' profiles connect straight to the host.
    ''' </summary>
    remoteHost
End Enum

Public Enum CurrentAppTheme
    Light
    Dark
End Enum

Public Enum LocalisationType
    <Description("English")> English
    <Description("German")> German
End Enum

Public Enum IniType
    ini
    json
End Enum

Public Enum IniFileOrigin
    File
    [Default]
End Enum

Public Enum ManualMacroInvokeType
    macro
    macrovorlage
End Enum

Public Enum ReplacesInputOutputType
    Input
    Output
End Enum

Public Enum VersionCompareOperator
    Equal
    NotEqual
    Greater
    GreaterOrEqual
    Less
    LessOrEqual
End Enum

Public Enum DBWFunctionType
    none
    DB
    DataKonfig
    Macro
    Notification
End Enum

''' <summary>
''' The XNSystem settings a script can read (their BEZ).
''' </summary>
Public Enum XNSystemValue
    iname
    tdb
    tudp
    macrocode
End Enum

Public Enum PushTarget
    All
    Admins
End Enum

Public Enum enumExportTyp
    CSV
    XLSX
End Enum

Public Enum S7Types
    _Bit
    _Byte
    _Char
    _Word
    _Int
    _DWord
    _DInt
    _Real
    _Time
    _Counter
End Enum

Public Enum ModbusFunctionType
    ''' <summary>
    ''' The values equal the standard Modbus function codes, which is why the numbering jumps from 6
    ''' to 15 for the multiple-write functions.
    ''' </summary>
    ReadCoils = 1
    ReadDiscreteInputs = 2
    ReadHoldingRegisters = 3
    ReadInputRegisters = 4
    WriteSingleCoil = 5
    WriteSingleRegister = 6
    WriteMultipleCoils = 15
    WriteMultipleRegisters = 16
End Enum

Public Enum ModbusDataType
    Bool
    Int16
    UInt16
    Int32
    UInt32
    Float
    [Double]
End Enum

''' <summary>
''' Byte order within a register and register order across registers.
''' </summary>
Public Enum ModbusDataFormat
    BigEndian
    LittleEndian
End Enum

Public Enum BACNetTransportType
    UDP
    Ethernet
End Enum

Public Enum DateRange
    Start
    [End]
End Enum

Public Enum RelativeStartingTime
    Now
    Today
    StartOfWeek
    StartOfMonth
    StartOfYear
End Enum

Public Enum OffsetUnit
    Seconds
    Minutes
    Hours
    Days
    Weeks
    Months
    Years
End Enum

''' <summary>
''' ByRef lets a release routine change the caller's own variable, for example setting it to Nothing
''' once the object has been released.
''' </summary>
Public Delegate Sub DelegateReleaseDBConnection(ByRef connection As DbConnection)
Public Delegate Sub DelegateReleaseDBCommand(ByRef command As DbCommand)
Public Delegate Sub DelegateReleaseDBDataReader(ByRef reader As DbDataReader)
