' Defines an abstract, observable base object that owns many public in-memory collections of
' configuration and runtime objects. It also declares, as MustOverride members, the operations a
' concrete subclass must supply: value reads and writes by name, macro and rule hooks, logging,
' UDP, mail, push, HTTP and FTP calls, database helpers, sun-position functions and load-profile
' functions. The protected constructor creates every collection, dictionary and lock once and
' empty. Scalar settings and references such as the AES helper stay at their defaults until
' assigned. The concurrent dictionaries and the lock objects are the shared state that code on
' several threads must respect.
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Security.Cryptography
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CryptoLib
Imports Newtonsoft.Json


Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject

    'Enthält Skriptfunktionen zu DataKonfig Objekten, gekoppelt mit der Umwelt

    'Beinhaltet Regeln, Formeln und SchemaXAML
    'Enthält Funktionen, die z.B.: DK´s in Caches suchen lassen



    Public ImagePath As String
    ''' <summary>
    ''' Starts as Nothing, while its companion line list is created empty in the constructor, so
    ''' code reading both must handle a null string next to an empty list.
    ''' </summary>
    Private _LastCompiledMacroCode As String
    Private _LastCompiledMacroCodeLines As List(Of String)
    ''' <summary>
    ''' The constructor does not create this object, so it stays Nothing until assigned; any member
    ''' access before then throws a NullReferenceException.
    ''' </summary>
    Public xNetAES As CryptWithSalt
    Public _MyInstName As String
    ''' <summary>
    ''' Guards xNetValueStorage, which is a plain Dictionary and not thread-safe; reads and writes
    ''' from more than one thread have to happen inside SyncLock on this object.
    ''' </summary>
    Public xNetValueStorageLock As Object
    ''' <summary>
    ''' Created with the default comparer, so keys are case-sensitive, and values are untyped
    ''' Object, so readers must cast what they take out.
    ''' </summary>
    Public xNetValueStorage As Dictionary(Of String, Object)


    ''' <summary>
    ''' Like the other ObservableCollection fields, created empty once in the constructor;
    ''' ObservableCollection raises CollectionChanged on each Add or Remove but is not thread-safe,
    ''' so writers on different threads need to coordinate.
    ''' </summary>
    Public CachedUser As ObservableCollection(Of clsUser)
    Public CachedSchemaXAML As ObservableCollection(Of clsSchemaXAML)
    Public CachedSchemaHTML As ObservableCollection(Of clsWWWSchema)
    Public CachedRegeln As ObservableCollection(Of clsRegel)

    Public CachedFormeln As ObservableCollection(Of clsFormel)



    Public CachedMeldungen As ObservableCollection(Of clsMeldung)

    Public CachedFilterIN As ObservableCollection(Of clsFilterIN)
    Public CachedMailClients As ObservableCollection(Of clsMail)
    Public CachedMacroVorlagen As ObservableCollection(Of clsMacroVorlage)
    Public CachedMacros As ObservableCollection(Of clsMacro)
    Public CachedExports As ObservableCollection(Of clsExport)
    Public SiMonUDPList As ObservableCollection(Of clsSiMonInstanz)

    ''' <summary>
    ''' Observable, concurrent dictionary of data-config objects keyed by string; the field on the
    ''' next line has the same key and value types but raises no change notifications.
    ''' </summary>
    Public NewDKCacheDictionary As clsObservableConcurrentDictionary(Of String, clsDataKonfig)
    ''' <summary>
    ''' Plain ConcurrentDictionary with the default string comparer, so two keys that differ only in
    ''' case are separate entries.
    ''' </summary>
    Public NewDKCacheDictionaryX As ConcurrentDictionary(Of String, clsDataKonfig)

    ''' <summary>
    ''' String-to-string map; being a ConcurrentDictionary, it allows TryAdd, GetOrAdd and lookups
    ''' from several threads without an external lock.
    ''' </summary>
    Public ConvertedXamlsCacheDictionary As ConcurrentDictionary(Of String, String)

    Public CachedXNSystem As ObservableCollection(Of clsXNSystem)
    Public CachedXNSystemHistory As ObservableCollection(Of clsXNSystemHistory)
    Public CachedBasicUDP As ObservableCollection(Of clsBasicUDP)
    Public CachedImages As ObservableCollection(Of clsBilder)
    Public CachedPushIds As ObservableCollection(Of String)
    Public CachedNeuralNetConfig As ObservableCollection(Of clsConfigNeuralNet)
    Public CachedS7Config As ObservableCollection(Of clsConfigS7Base)

    Public CachedHostWebsocketConnectors As ObservableCollection(Of clsHostWebsocketConnector)
    ''' <summary>
    ''' Callback handlers keyed by string; TryAdd with an existing key returns False instead of
    ''' overwriting, so a second registration under the same key does not replace the first.
    ''' </summary>
    Public CachedCallBacks As ConcurrentDictionary(Of String, clsCallBackHandler)

    Public ConfigUDPCMIRead_Collect As ObservableCollection(Of clsConfigUDPCMI)
    Public ConfigUDPCMIWrite_Collect As ObservableCollection(Of clsConfigUDPCMI)

    Public ConfigCGIRead_Collect_Net As ObservableCollection(Of clsConfigCMICGINET)
    Public ConfigCGIRead_Collect_Data As ObservableCollection(Of clsConfigCMICGIDATA)

    Public ConfigNModBusMaster_Collect As ObservableCollection(Of clsConfigNModBusMaster)
    ''' <summary>
    ''' Integer fields like this one are never set by the constructor, so they read 0 until
    ''' assigned; the same holds for the other _aktiv/_active flags, the ports and the resend
    ''' interval below.
    ''' </summary>
    Public ConfigNModBusMaster_aktiv As Integer
    Public ConfigNModBusSlave_Collect As ObservableCollection(Of clsConfigNModbusSlave)
    Public ConfigNModBusSlave_aktiv As Integer

    Public ConfigSNMPManager_Collect As ObservableCollection(Of clsConfigSNMPManager)
    Public ConfigSNMPManager_active As Integer

    Public ConfigOPCClient_Collect As ObservableCollection(Of clsConfigOPCClient)
    Public ConfigOPCClient_Active As Integer

    Public ConfigKNXNet_Collect As ObservableCollection(Of clsConfigKNXNet)
    Public ConfigKNXDataR_Collect As ObservableCollection(Of clsConfigKNXData)
    Public ConfigKNXDataW_Collect As ObservableCollection(Of clsConfigKNXData)

    Public ConfigBeckhoff_Collect As ObservableCollection(Of clsConfigBeckhoffNet)

    Public ConfigBACnetTransport_Collect As ObservableCollection(Of clsBACnetTransport)
    Public ConfigBACnetProperty_Collect As ObservableCollection(Of clsBACnetProperty)
    Public ConfigBACnetServerProperty_Collect As ObservableCollection(Of clsBACnetServerProperty)

    Public ConfigApiClass_Collect As ObservableCollection(Of clsConfigApiClass)
    Public ConfigApiMethod_Collect As ObservableCollection(Of clsConfigApiMethod)

    Public ConfigUDPCMIRead_aktiv As Integer
    Public ConfigUDPCMIRead_port As Integer
    Public ConfigUDPCMIWrite_aktiv As Integer
    Public ConfigUDPCMIWrite_port As Integer
    Public ConfigUDPCMIWrite_ResendIntervalSeconds As Integer

    ''' <summary>
    ''' ReadOnly means only the constructor can assign this collection, so every holder of a
    ''' reference keeps seeing the same instance; its contents can still change freely.
    ''' </summary>
    Public ReadOnly HostLogs As ObservableCollection(Of clsHostLogMessage)
    ''' <summary>
    ''' Starts at 0 because the constructor leaves it unset.
    ''' </summary>
    Public HostLogLimit As Integer
    ''' <summary>
    ''' Protected and ReadOnly, so subclasses implementing AddHostLogMessage and
    ''' ClearHostLogMessages can SyncLock on the same instance, and it cannot be swapped after
    ''' construction.
    ''' </summary>
    Protected ReadOnly _HostLogLock As Object

    ''' <summary>
    ''' Paired with _BackgroundLogsLock and BackgroundLogLimit in the same way HostLogs is paired
    ''' with its lock and limit; the limit likewise starts at 0.
    ''' </summary>
    Public ReadOnly BackgroundLogs As ObservableCollection(Of clsDateString)
    Public BackgroundLogLimit As Integer
    Protected ReadOnly _BackgroundLogsLock As Object

    ''' <summary>
    ''' Creates every collection and dictionary empty, and the locks.
    ''' </summary>
    Protected Sub New()
        _LastCompiledMacroCodeLines = New List(Of String)
        xNetValueStorageLock = New Object
        xNetValueStorage = New Dictionary(Of String, Object)
        ' Because the class is MustInherit and this constructor runs before any subclass
        ' constructor body, subclass code already finds every dictionary and collection in place.
        NewDKCacheDictionary = New clsObservableConcurrentDictionary(Of String, clsDataKonfig)
        NewDKCacheDictionaryX = New ConcurrentDictionary(Of String, clsDataKonfig)
        ConvertedXamlsCacheDictionary = New ConcurrentDictionary(Of String, String)
        CachedCallBacks = New ConcurrentDictionary(Of String, clsCallBackHandler)
        CachedUser = New ObservableCollection(Of clsUser)
        CachedSchemaXAML = New ObservableCollection(Of clsSchemaXAML)
        CachedSchemaHTML = New ObservableCollection(Of clsWWWSchema)
        CachedRegeln = New ObservableCollection(Of clsRegel)
        CachedFormeln = New ObservableCollection(Of clsFormel)
        CachedMeldungen = New ObservableCollection(Of clsMeldung)
        CachedFilterIN = New ObservableCollection(Of clsFilterIN)
        CachedMailClients = New ObservableCollection(Of clsMail)
        CachedMacroVorlagen = New ObservableCollection(Of clsMacroVorlage)
        CachedMacros = New ObservableCollection(Of clsMacro)
        CachedExports = New ObservableCollection(Of clsExport)
        SiMonUDPList = New ObservableCollection(Of clsSiMonInstanz)
        CachedXNSystem = New ObservableCollection(Of clsXNSystem)
        CachedXNSystemHistory = New ObservableCollection(Of clsXNSystemHistory)
        CachedBasicUDP = New ObservableCollection(Of clsBasicUDP)
        CachedImages = New ObservableCollection(Of clsBilder)
        CachedPushIds = New ObservableCollection(Of String)
        CachedNeuralNetConfig = New ObservableCollection(Of clsConfigNeuralNet)
        CachedS7Config = New ObservableCollection(Of clsConfigS7Base)
        CachedHostWebsocketConnectors = New ObservableCollection(Of clsHostWebsocketConnector)
        ConfigUDPCMIRead_Collect = New ObservableCollection(Of clsConfigUDPCMI)
        ConfigUDPCMIWrite_Collect = New ObservableCollection(Of clsConfigUDPCMI)
        ConfigCGIRead_Collect_Net = New ObservableCollection(Of clsConfigCMICGINET)
        ConfigCGIRead_Collect_Data = New ObservableCollection(Of clsConfigCMICGIDATA)
        ConfigNModBusMaster_Collect = New ObservableCollection(Of clsConfigNModBusMaster)
        ConfigNModBusSlave_Collect = New ObservableCollection(Of clsConfigNModbusSlave)
        ConfigSNMPManager_Collect = New ObservableCollection(Of clsConfigSNMPManager)
        ConfigOPCClient_Collect = New ObservableCollection(Of clsConfigOPCClient)
        ConfigKNXNet_Collect = New ObservableCollection(Of clsConfigKNXNet)
        ConfigKNXDataR_Collect = New ObservableCollection(Of clsConfigKNXData)
        ConfigKNXDataW_Collect = New ObservableCollection(Of clsConfigKNXData)
        ConfigBeckhoff_Collect = New ObservableCollection(Of clsConfigBeckhoffNet)
        ConfigBACnetTransport_Collect = New ObservableCollection(Of clsBACnetTransport)
        ConfigBACnetProperty_Collect = New ObservableCollection(Of clsBACnetProperty)
        ConfigBACnetServerProperty_Collect = New ObservableCollection(Of clsBACnetServerProperty)
        ConfigApiClass_Collect = New ObservableCollection(Of clsConfigApiClass)
        ConfigApiMethod_Collect = New ObservableCollection(Of clsConfigApiMethod)
        ' HostLogs, BackgroundLogs and both locks are ReadOnly, so this constructor is the only
        ' place they can be assigned; a subclass constructor cannot replace them.
        HostLogs = New ObservableCollection(Of clsHostLogMessage)
        BackgroundLogs = New ObservableCollection(Of clsDateString)
        _HostLogLock = New Object
        _BackgroundLogsLock = New Object
    End Sub

    ''' <summary>
    ''' These private settings fields start at their type defaults (Nothing, False or 0), since the
    ''' constructor does not assign them.
    ''' </summary>
    Private m_LabelColor As String
    Private m_WetterInterval As String
    Private m_fehlerprot As Boolean
    Private m_vpl_visualisation As String
    Private m_WetterSammeln As String
    Private m_SystemUsageCPUUsageInterval As Long
    Private m_SMSUser As String
    Private m_SMSPwd As String
    Private m_SMSCustID As String
    Private m_email_host As String
    Private m_email_user As String
    Private m_email_pass As String
    Private m_email_box As String
    Private m_email_port As String
    Private m_email_ssl As String
    Private m_TDB As String
    Private m_CachedIPs As String
    ''' <summary>
    ''' Unlike its private neighbours this field is Public, so outside code can write it directly.
    ''' </summary>
    Public _UDPInstName As String
    Private m_InstName As String
    Private m_AllgMacro As String
    Private m_TargetDB As String
    Private m_dbstack_GroupData As Boolean
    Private m_dbstack_WaitingForCancelDelayMS As Integer
    Private m_dbstack_ConsumeLoopDelayMS As Integer

    ''' <summary>
    ''' From here on every MustOverride member has no body; a concrete subclass must implement all
    ''' of them before it can be instantiated.
    ''' </summary>
    Public MustOverride Function ReturnExportFirstOrDefault(ByVal sName As String) As clsExport

    Public MustOverride Sub DoExport(ByVal export As clsExport)

    Public MustOverride Sub TryDKLog(LogMessage As String)

    Public MustOverride ReadOnly Property SiMon_UDP_Sender_Port As String

    Public MustOverride Sub InitDatenImport(ByVal DirPath As String, Optional ByVal DontEncrypt As Boolean = False)

    Public MustOverride Sub StartupFunction()
    Public MustOverride Sub DoActivityLogDKChange(ByVal _DKName As String, ByVal _fromValue As String, ByVal _toValue As String, Optional ByVal _CustomDate As String = "")
    Public MustOverride Sub DoActivityLog(ByVal _Wert As String, Optional ByVal _CustomDate As String = "")
    Public MustOverride Sub CheckImageCreation()

    Public MustOverride Function MeldungTextReplace(ByVal meldungsText As String) As String

    ''' <summary>
    ''' Returns Object, so callers must cast or convert the result to the type they expect.
    ''' </summary>
    Public MustOverride Function Wert(ByVal sName As String) As Object
    ''' <summary>
    ''' Coordinates arrive here as Strings, while the sun functions further down take Double, so
    ''' callers pass different types for the same kind of value.
    ''' </summary>
    Public MustOverride Sub MacroWetter(ByVal sName As String, ByVal longitude As String, ByVal latitude As String)

    Public MustOverride Sub ErrorLogForMacros(ByVal myEx As Exception)
    Public MustOverride Sub LogMacro(ByVal myS As String)
    Public MustOverride Sub LogErrorForRegeln(ByVal myex As Exception)

    ''' <summary>
    ''' Marked Default, so indexing an instance directly, as in obj("name"), resolves to this
    ''' read-only property.
    ''' </summary>
    Default Public MustOverride ReadOnly Property DKBeforeLastValue(ByVal _sName As String) As Object

    ''' <summary>
    ''' A property with parameters, so a write looks like obj.MacroWert("name") = value and carries
    ''' the optional arguments with it. VB binds optional defaults at the call site, so changing a
    ''' default here only reaches callers once they are recompiled.
    ''' </summary>
    Public MustOverride Property MacroWert(ByVal _sName As String, Optional ByVal CreateDK As Boolean = True,
                                           Optional ByVal asTemp As Boolean = True, Optional history As Boolean = True,
                                           Optional ByVal timePeriod As Integer = 0, Optional ByVal valuetyp As Integer = 3,
                                           Optional ByVal einheit As String = "", Optional ByVal basicValue As String = "", Optional ByVal maxValue As Double = 0.0,
                                           Optional ByVal minValue As Double = 0.0, Optional ByVal valueChangeRange As Double = 0.0,
                                           Optional valueChangeTimeRange As Long = 0, Optional onlyOnChange As Boolean = True,
                                           Optional MaxHistoryCount As Long = 0, Optional ByVal bez As String = "", Optional dezimalen As Integer = 0,
                                           Optional ViewerDK As Boolean = False, Optional [ReadOnly] As Boolean = False,
                                           Optional WriteLastValue As Boolean = True, Optional Revisionssicher As Integer = 0,
                                           Optional IsConfigDK As Boolean = False) As Object

    ''' <summary>
    ''' Overload keyed by the clsDataKonfig object instead of its name, and without any of the
    ''' optional arguments of the name-based form.
    ''' </summary>
    Public MustOverride Property MacroWert(ByVal _inputDK As clsDataKonfig) As Object

    ''' <summary>
    ''' Same parameters as the name-based MacroWert up to dezimalen, but without ViewerDK, ReadOnly,
    ''' WriteLastValue, Revisionssicher and IsConfigDK, so those options cannot be passed through
    ''' this property.
    ''' </summary>
    Public MustOverride Property RegelWert(ByVal _sName As String, Optional ByVal CreateDK As Boolean = True,
                                           Optional ByVal asTemp As Boolean = True, Optional ByVal history As Boolean = True,
                                           Optional ByVal timePeriod As Integer = 0, Optional ByVal valuetyp As Integer = 3,
                                           Optional ByVal einheit As String = "", Optional ByVal basicValue As String = "", Optional ByVal maxValue As Double = 0.0,
                                           Optional ByVal minValue As Double = 0.0, Optional ByVal valueChangeRange As Double = 0.0,
                                           Optional valueChangeTimeRange As Long = 0, Optional onlyOnChange As Boolean = True,
                                           Optional MaxHistoryCount As Long = 0, Optional ByVal bez As String = "", Optional dezimalen As Integer = 0) As Object

    Public MustOverride Sub UDPSend(ByVal stringToSend As String, ByVal targetport As Integer, ByVal targetIP As String,
                                    Optional ByVal LocalIP As String = "255.255.255.255", Optional ByVal Crypt As Integer = 0, Optional ByVal SourcePort As Integer = 0)

    ''' <summary>
    ''' Both UDPSend overloads take three required arguments; the type of the second one, an Integer
    ''' port here versus a String IP in this overload, is what selects between them.
    ''' </summary>
    Public MustOverride Sub UDPSend(ByVal stringToSend As String, ByVal targetip As String, ByVal sname As String)

    Public MustOverride Sub UPDEmfaengerAnlegen(ByVal sname As String, ByVal ip As String, ByVal port As Integer, Optional refnames As String = "", Optional aktiv As Integer = 1, Optional crypt As Integer = 0)

    ''' <summary>
    ''' DBWFunction attaches a name, a description and a sample call to the member, readable through
    ''' reflection; the first argument repeats the member name, and CodeSample is plain text that is
    ''' never compiled.
    ''' </summary>
    <DBWFunction("DBWUpdateOrCreateSiMonUser",
                 Description:="Creates/Updates SiMon-User. Password can be optional",
                 CodeSample:="Dim result as strctDBWResult = SI.DBWUpdateOrCreateSiMonUser(userObj, ""Pass123!"")")>
    Public MustOverride Function DBWUpdateOrCreateSiMonUser(ByVal UserObj As clsUser, Optional ByVal UserPass As String = "") As strctDBWResult

    <DBWFunction("DBWVerifyUser",
                 Description:="Verifies User-Login",
                 CodeSample:="Dim result as Boolean = SI.DBWVerifyUser(""testuser"", ""testpass"")")>
    Public MustOverride Function DBWVerifyUser(ByVal username As String, ByVal userpass As String) As Boolean

    <DBWFunction("DBWGetXNSystemValue",
                 Description:="Returns the Value of the given XNSystem-Table",
                 CodeSample:="Dim result as String = SI.DBWGetXNSystemValue(xnsysteminput)")>
    Public MustOverride Function DBWGetXNSystemValue(input As XNSystemValue) As String

    <DBWFunction("DBWCancelMacros",
                 Description:="sends CancelAsync to all running macros",
                 CodeSample:="SI.DBWCancelMacros()")>
    Public MustOverride Sub DBWCancelMacros()

    <DBWFunction("DBWCancelSingleMacro",
                 Description:="sends CancelAsync to specific macro",
                 CodeSample:="SI.DBWCancelSingleMacro(""Testname"")")>
    Public MustOverride Sub DBWCancelSingleMacro(ByVal sName As String)

    ''' <summary>
    ''' Tags, Users and Segments are optional lists defaulting to Nothing, so an implementation has
    ''' to allow for a missing list as well as an empty one.
    ''' </summary>
    <DBWFunction("DBWSendOneSignalNotification",
                 Description:="Sending Notification to the OneSignal-Service",
                 CodeSample:="Dim result as Boolean = SI.DBWSendOneSignalNotification(HeadersDict, ContentsDict, TagsList, UsersList, SegmentsList)")>
    Public MustOverride Function DBWSendOneSignalNotification(ByVal Headers As Dictionary(Of String, String),
               ByVal Contents As Dictionary(Of String, String),
               Optional ByVal Tags As List(Of String) = Nothing,
               Optional ByVal Users As List(Of String) = Nothing,
               Optional ByVal Segments As List(Of String) = Nothing) As Boolean

    <DBWFunction("DBWSendPushNotification",
                  CodeSample:="Dim result as Boolean = SI.DBWSendPushNotification(header, content, targets)",
                  Description:="Send Push-Notification")>
    Public MustOverride Function DBWSendPushNotification(ByVal header As String, ByVal content As String, ByVal targets As PushTarget) As Boolean


    ''' <summary>
    ''' Three overloads share the attribute name DBWReleaseDBObject, so that name alone does not
    ''' identify one of them. ByRef lets the implementation reassign the caller's variable, for
    ''' example to Nothing.
    ''' </summary>
    <DBWFunction("DBWReleaseDBObject",
                 Description:="Releases the given DB-Object",
                 CodeSample:="SI.DBWReleaseDBObject(dbconnection)")>
    Public MustOverride Sub DBWReleaseDBObject(ByRef someConnection As DbConnection)


    <DBWFunction("DBWReleaseDBObject",
                 Description:="Releases the given DB-Object",
                 CodeSample:="SI.DBWReleaseDBObject(dbcommand)")>
    Public MustOverride Sub DBWReleaseDBObject(ByRef someCommand As DbCommand)

    <DBWFunction("DBWReleaseDBObject",
                 Description:="Releases the given DB-Object",
                 CodeSample:="SI.DBWReleaseDBObject(dbreader)")>
    Public MustOverride Sub DBWReleaseDBObject(ByRef someReader As DbDataReader)

    ''' <summary>
    ''' Hands out a DbCommand, so the caller holds an object that the DbCommand overload of
    ''' DBWReleaseDBObject accepts.
    ''' </summary>
    <DBWFunction("DBWGetDBCommand",
                 Description:="Returns an empty DBCommand",
                 CodeSample:="Dim result as DbCommand = SI.DBWGetDBCommand()")>
    Public MustOverride Function DBWGetDBCommand() As DbCommand

    <DBWFunction("DBWGetDBParameter",
                Description:="Returns an DBParameter to be used in DBCommands",
                CodeSample:="Dim result as DbParameter = SI.DBWGetDBParameter(paramname, paramvalue)")>
    Public MustOverride Function DBWGetDBParameter(ByVal paramName As String, ByVal paramValue As Object) As DbParameter

    <DBWFunction("DBWSQLDeleteAllFromTable",
                 Description:="Deletes content of given table",
                 CodeSample:="SI.DBWSQLDeleteAllFromTable(tablename, OptionalConnType)")>
    Public MustOverride Sub DBWSQLDeleteAllFromTable(ByVal tablename As String, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection)

    ''' <summary>
    ''' commandobj is ByRef, so the implementation can hand back the command it used; the caller
    ''' then holds both the command and the returned reader to pass to the DBWReleaseDBObject
    ''' overloads.
    ''' </summary>
    <DBWFunction("DBWSQLExecuteReader",
                 Description:="Returns Reader to given statement",
                 CodeSample:="Dim result as DbDataReader = SI.DBWSQLExecuteReader(statment, commandobj, conntype)")>
    Public MustOverride Function DBWSQLExecuteReader(ByVal _statement As String, ByRef commandobj As DbCommand, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection) As DbDataReader

    ''' <summary>
    ''' ConnType defaults to ConfigConnection in every SQL helper here, so a call that omits it
    ''' targets that connection type; SQLParameters defaults to Nothing.
    ''' </summary>
    <DBWFunction("DBWSQLExecuteNonQuery",
                 Description:="Calls ExecuteNonQuery for the statement and returns the result",
                 CodeSample:="Dim result as Integer = SI.DBWSQLExecuteNonQuery(statement, Cconntype, sqlparameterslist)")>
    Public MustOverride Function DBWSQLExecuteNonQuery(ByVal _statement As String, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection, Optional SQLParameters As List(Of DbParameter) = Nothing) As Integer

    ''' <summary>
    ''' This overload takes a ready DbCommand ByRef, such as one from DBWGetDBCommand with
    ''' parameters from DBWGetDBParameter, instead of a statement string.
    ''' </summary>
    <DBWFunction("DBWSQLExecuteNonQuery",
                 Description:="Calls ExecuteNonQuery for the commandobj and returns the result",
                 CodeSample:="Dim result as Integer = SI.DBWSQLExecuteNonQuery(commandobj, conntype)")>
    Public MustOverride Function DBWSQLExecuteNonQuery(ByRef commandobj As DbCommand, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection) As Integer

    ''' <summary>
    ''' The declared return type is Integer whatever the statement selects, so a non-integer scalar
    ''' has to be converted by the implementation.
    ''' </summary>
    <DBWFunction("DBWSQLExecuteScalar",
                 Description:="Calls ExecuteScalar for the statement and returns the result",
                 CodeSample:="Dim result as Integer = SI.DBWSQLExecuteScalar(commandobj, conntype)")>
    Public MustOverride Function DBWSQLExecuteScalar(ByVal _statement As String, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection, Optional SQLParameters As List(Of DbParameter) = Nothing) As Integer

    <DBWFunction("DBWSQLExecuteScalar",
                 Description:="Calls ExecuteScalar for the commandobj and returns the result",
                 CodeSample:="Dim result as Integer = SI.DBWSQLExecuteScalar(commandobj, conntype)")>
    Public MustOverride Function DBWSQLExecuteScalar(ByRef commandobj As DbCommand, Optional ConnType As DBConnectionType = DBConnectionType.ConfigConnection) As Integer

    ''' <summary>
    ''' ChangeDict maps selectors from clsDataKonfig.enumDKProperties to new values typed as Object.
    ''' Both parameters are ByRef, so the implementation may replace the caller's references.
    ''' </summary>
    <DBWFunction("DBWDKSetProperty",
                 Description:="Changes the DKObject based on the ChangeDictionary",
                 CodeSample:="Dim result as Integer = SI.DBWDKSetProperty(dkobj, ChangeDict)")>
    Public MustOverride Function DBWDKSetProperty(ByRef dkobj As clsDataKonfig, ByRef ChangeDict As Dictionary(Of clsDataKonfig.enumDKProperties, Object)) As Integer

    ''' <summary>
    ''' Headers are a list of string pairs rather than a dictionary, so order is kept and the same
    ''' header name can appear twice. The body is raw bytes, and the defaults are GET with a
    ''' form-urlencoded content type.
    ''' </summary>
    <DBWFunction("DBWHTTPRequest",
                 Description:="Makes a HTTP-Request and returns the result",
                 CodeSample:="Dim result as String = SI.DBWHTTPRequest(uristring, methodstring, headerslist, streamBytes, contenttype)")>
    Public MustOverride Function DBWHTTPRequest(ByVal _uri As String, Optional ByVal _method As String = "GET", Optional ByVal _header As List(Of (String, String)) = Nothing, Optional ByVal _stream As Byte() = Nothing, Optional ByVal _contentType As String = "application/x-www-form-urlencoded") As String

    ''' <summary>
    ''' Returns an open Stream, so the caller owns it and is responsible for disposing it.
    ''' </summary>
    <DBWFunction("DBWFTPStream",
                 Description:="Opens a FTP-Stream and returns it",
                 CodeSample:="Dim result as Stream = SI.DBWFTPStream(uristring, username, userpass)")>
    Public MustOverride Function DBWFTPStream(ByVal _uri As String, ByVal _user As String, ByVal _pass As String) As Stream

    ''' <summary>
    ''' The two DBWFTPUpload overloads differ only in the last parameter: a byte array with the data
    ''' itself, or a String holding a local file path.
    ''' </summary>
    <DBWFunction("DBWFTPUpload",
                Description:="Uploads given Data to FTP-Server",
                CodeSample:="Dim result as Boolean = SI.DBWFTPUpload(uristring, username, userpass, remotepath, databytes)")>
    Public MustOverride Function DBWFTPUpload(ByVal _uri As String, ByVal _user As String, ByVal _pass As String, ByVal _remotepath As String, ByVal _data As Byte()) As Boolean

    <DBWFunction("DBWFTPUpload",
                Description:="Uploads given File to FTP-Server",
                CodeSample:="Dim result as Boolean = SI.DBWFTPUpload(uristring, username, userpass, remotepath, localfilepath)")>
    Public MustOverride Function DBWFTPUpload(ByVal _uri As String, ByVal _user As String, ByVal _pass As String, ByVal _remotepath As String, ByVal _localfile As String) As Boolean

    <DBWFunction("DBWgetFullInitInfo",
                 Description:="Gets the Init-Info used for host",
                 CodeSample:="Dim result as clsIniOutput = SI.DBWgetFullInitInfo()")>
    Public MustOverride Function DBWgetFullInitInfo() As clsIniOutput


    ''' <summary>
    ''' Four overloads cover each pairing of name or object for the data config and for the macro,
    ''' and skipIfRegistered defaults to True in all of them.
    ''' </summary>
    <DBWFunction("DBWregisterMacroTrigger",
                 Description:="Registers a trigger for the given dk on the given macro",
                 CodeSample:="Dim result as Boolean = SI.DBWregisterMacroTrigger(dkname, macroname, true)")>
    Public MustOverride Function DBWregisterMacroTrigger(ByVal dk As String, ByVal macro As String, Optional ByVal skipIfRegistered As Boolean = True) As Boolean

    <DBWFunction("DBWregisterMacroTrigger",
                 Description:="Registers a trigger for the given dk on the given macro",
                 CodeSample:="Dim result as Boolean = SI.DBWregisterMacroTrigger(dkobj, macroobj, true)")>
    Public MustOverride Function DBWregisterMacroTrigger(ByVal dk As clsDataKonfig, ByVal macro As clsMacro, Optional ByVal skipIfRegistered As Boolean = True) As Boolean

    <DBWFunction("DBWregisterMacroTrigger",
                 Description:="Registers a trigger for the given dk on the given macro",
                 CodeSample:="Dim result as Boolean = SI.DBWregisterMacroTrigger(dkobj, macroname, true)")>
    Public MustOverride Function DBWregisterMacroTrigger(ByVal dk As clsDataKonfig, ByVal macro As String, Optional ByVal skipIfRegistered As Boolean = True) As Boolean

    <DBWFunction("DBWregisterMacroTrigger",
                 Description:="Registers a trigger for the given dk on the given macro",
                 CodeSample:="Dim result as Boolean = SI.DBWregisterMacroTrigger(dkname, macroobj, true)")>
    Public MustOverride Function DBWregisterMacroTrigger(ByVal dk As String, ByVal macro As clsMacro, Optional ByVal skipIfRegistered As Boolean = True) As Boolean

    ''' <summary>
    ''' Deregistration mirrors the four register overloads in the same pairings, but has no skip
    ''' flag.
    ''' </summary>
    <DBWFunction("DBWderegisterMacroTrigger",
                Description:="Removes a trigger for the given dk from the given macro",
                CodeSample:="Dim result as Boolean = SI.DBWderegisterMacroTrigger(dkobj, macroobj)")>
    Public MustOverride Function DBWderegisterMacroTrigger(ByVal dk As clsDataKonfig, ByVal macro As clsMacro) As Boolean

    <DBWFunction("DBWderegisterMacroTrigger",
             Description:="Removes a trigger for the given dk from the given macro",
             CodeSample:="Dim result as Boolean = SI.DBWderegisterMacroTrigger(dkname, macroobj)")>
    Public MustOverride Function DBWderegisterMacroTrigger(ByVal dk As String, ByVal macro As clsMacro) As Boolean

    <DBWFunction("DBWderegisterMacroTrigger",
             Description:="Removes a trigger for the given dk from the given macro",
             CodeSample:="Dim result as Boolean = SI.DBWderegisterMacroTrigger(dkobj, macroname)")>
    Public MustOverride Function DBWderegisterMacroTrigger(ByVal dk As clsDataKonfig, ByVal macro As String) As Boolean

    <DBWFunction("DBWderegisterMacroTrigger",
             Description:="Removes a trigger for the given dk from the given macro",
             CodeSample:="Dim result as Boolean = SI.DBWderegisterMacroTrigger(dkname, macroname)")>
    Public MustOverride Function DBWderegisterMacroTrigger(ByVal dk As String, ByVal macro As String) As Boolean


    ''' <summary>
    ''' subject defaults to a fixed German text meaning "no subject" when the caller leaves it out.
    ''' </summary>
    Public MustOverride Sub SendMacroMail(ByVal bodyText As String, ByVal [to] As String, Optional ByVal subject As String = "Kein Betreff")

    ''' <summary>
    ''' Each German-named sun function has an English-named twin with an identical signature; both
    ''' are MustOverride, so a subclass implements every pair. Longitude comes before latitude, and
    ''' timezone defaults to Nothing.
    ''' </summary>
    Public MustOverride Function Sonnenaufgang(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime
    Public MustOverride Function Sunrise(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime

    Public MustOverride Function Sonnenuntergang(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime
    Public MustOverride Function Sunset(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime

    Public MustOverride Function Mittagszeit(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime
    Public MustOverride Function Noon(ByVal day As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As DateTime
    ''' <summary>
    ''' Sonnenhoehe and SunHeight take a point in time rather than a day and return a Double instead
    ''' of a DateTime; the direction pair below does the same.
    ''' </summary>
    Public MustOverride Function Sonnenhoehe(ByVal time As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As Double
    Public MustOverride Function SunHeight(ByVal time As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As Double

    Public MustOverride Function Sonnenrichtung(ByVal time As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As Double
    Public MustOverride Function SunDirection(ByVal time As DateTime, ByVal longitude As Double, ByVal latitude As Double, Optional ByVal timezone As TimeZoneInfo = Nothing) As Double

    ''' <summary>
    ''' von and bis default to Nothing, which for Date is DateTime.MinValue, so an implementation
    ''' cannot tell an omitted bound from an explicit MinValue. mode defaults to
    ''' SevenDays24HoursPerWeek and autocalc to 0.
    ''' </summary>
    Public MustOverride Sub ErzeugeLastgang(ByVal lastgangSName As String, ByVal refSName As String, Optional ByVal bez As String = "",
                                            Optional ByVal mode As clsLastgang.CalculationMode = clsLastgang.CalculationMode.SevenDays24HoursPerWeek,
                                            Optional ByVal von As Date = Nothing, Optional ByVal bis As Date = Nothing, Optional ByVal autocalc As Integer = 0)

    Public MustOverride Sub BerechneLastgang(ByVal lastgangSName As String)

    ''' <summary>
    ''' Takes the same lastgang name used by ErzeugeLastgang and BerechneLastgang, plus the date to
    ''' query, and returns a Double.
    ''' </summary>
    Public MustOverride Function LastgangWert(ByVal lastgangSName As String, ByVal abfrageDatum As Date) As Double

    Public MustOverride Sub ErstelleDiagramm(ByVal lastgangSName As String, ByVal diagrammDKSName As String)

    Public MustOverride Function GetDKFromCacheBySname(ByVal _sname As String) As clsDataKonfig

    Public MustOverride Function GetFormelErg(ByVal _sname As String) As Object

    ''' <summary>
    ''' timestamp is a nullable Date defaulting to Nothing, so HasValue tells an implementation
    ''' whether the caller supplied one.
    ''' </summary>
    Public MustOverride Sub AddHostLogMessage(message As String, Optional timestamp As Date? = Nothing)

    ''' <summary>
    ''' Clears HostLogs, the ReadOnly collection above; the collection instance itself can never be
    ''' replaced, only emptied, and _HostLogLock exists for coordinating such changes.
    ''' </summary>
    Public MustOverride Sub ClearHostLogMessages()

End Class
