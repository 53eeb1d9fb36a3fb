/*
 * Acts as the ValueViewer's local copy of the host's cache. Reads of data configs, formulas,
 * exports and system entries are answered from its dictionaries and lists, and it keeps host and
 * background log lists that are trimmed to a limit under locks. Writes and host services such as
 * SQL, FTP, HTTP, mail, push, UDP, sun positions and load profiles throw NotSupportedException
 * from HostOnly. Macro scheduling members do nothing or return false. Imports go through
 * StartImport, and a failure is only logged to the local logger.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using GalreRio;
using SiMon_Classes;
using IxvaNor.Library;
using System.Data.Common;

namespace IxvaNor.Library.Models
{
    public partial class Cache : clsCacheBase
    {
        /// <summary>
        /// The three websocket parts are observable so bound views update when a connection is
        /// attached or replaced.
        /// </summary>
        [ObservableProperty]
        private IWebsocket? _Websocket;
        /// <summary>
        /// The toolkit generates public properties named without the leading underscore, such as
        /// Websocket. Assign through those properties, not the fields, or no change notification is
        /// raised.
        /// </summary>
        [ObservableProperty]
        private IWebsocketHandler? _WebsocketHandler;
        [ObservableProperty]
        private IWebsocketSender? _WebsocketSender;

        /// <summary>
        /// Every log, macro-error and activity message in this class goes to this local logger, not
        /// to the host.
        /// </summary>
        private readonly clsSimpleLogger _Logger = new("Cache_ValueViewer");

        // The viewer's cache holds what the host sent; SQL, FTP, HTTP, mail, push, UDP, weather,
        // sun positions, load profiles and macro values belong to the host's cache (scripts on the host).
        private static NotSupportedException HostOnly() => new("Only the host's cache does this; the ValueViewer's cache holds the host's data.");

        #region DataKonfigs
        /// <summary>
        /// Resolves a name against each dictionary in turn, each with its own key transform. The
        /// first match wins, so a name present in two dictionaries resolves to the earlier one.
        /// </summary>
        public override clsDataKonfig? GetDKFromCacheBySname(string _sname)
        {
            foreach (var (dictionary, toKey) in GetDKCacheDictionaries())
                if (dictionary.TryGetValue(toKey(_sname), out var dk)) return dk;
            // Returns null when no dictionary holds the transformed name.
            return null;
        }

        /// <summary>
        /// Wert returns the latest value, while the indexer below returns the value before it, so
        /// Wert("x") and cache["x"] can differ. Both return null for an unknown name.
        /// </summary>
        public override object? Wert(string sName) => GetDKFromCacheBySname(sName)?.LastValue;
        public override object? this[string _sName] => GetDKFromCacheBySname(_sName)?.BeforeLastValue;
        /// <summary>
        /// Exact string equality, so the match is case-sensitive and the first duplicate wins. An
        /// unknown name gives null.
        /// </summary>
        public override object? GetFormelErg(string _sname) => CachedFormeln.FirstOrDefault(x => x.sName == _sname)?.TempErg;
        public override clsExport? ReturnExportFirstOrDefault(string sName) => CachedExports.FirstOrDefault(x => x.sName == sName);
        /// <summary>
        /// Looks the entry up by the enum member's name. A missing entry or a null WERTTEXT yields
        /// an empty string rather than null.
        /// </summary>
        public override string DBWGetXNSystemValue(XNSystemValue input) => GetXNSystemEntry(input.ToString())?.WERTTEXT ?? "";
        /// <summary>
        /// Returns the message unchanged; no placeholder replacement happens on this side.
        /// </summary>
        public override string MeldungTextReplace(string meldungsText) => meldungsText;
        public override void InitDatenImport(string DirPath, bool DontEncrypt = false)
        {
            // StartImport fills this through ref with the module that failed, so the log line can
            // name it.
            var moduleWithError = "";
            // A failed import is logged as info only, and callers get no return value or exception
            // to react to.
            if (!StartImport(DirPath, DontEncrypt, "", null, ref moduleWithError)) _Logger.LogInfo($"Import from {DirPath} failed at {moduleWithError}");
        }

        /// <summary>
        /// All creation and metadata arguments are ignored. An unknown name returns null and no
        /// data config is created.
        /// </summary>
        public override object? get_MacroWert(string _sName, bool CreateDK, bool asTemp, bool history, int timePeriod, int valuetyp, string einheit, string basicValue, double maxValue, double minValue, double valueChangeRange, long valueChangeTimeRange, bool onlyOnChange, long MaxHistoryCount, string bez, int dezimalen, bool ViewerDK, bool ReadOnly, bool WriteLastValue, int Revisionssicher, bool IsConfigDK) => Wert(_sName);
        public override void set_MacroWert(string _sName, bool CreateDK, bool asTemp, bool history, int timePeriod, int valuetyp, string einheit, string basicValue, double maxValue, double minValue, double valueChangeRange, long valueChangeTimeRange, bool onlyOnChange, long MaxHistoryCount, string bez, int dezimalen, bool ViewerDK, bool ReadOnly, bool WriteLastValue, int Revisionssicher, bool IsConfigDK, object Value) => throw HostOnly();
        /// <summary>
        /// A null data config yields null instead of throwing.
        /// </summary>
        public override object? get_MacroWert(clsDataKonfig _inputDK) => _inputDK?.LastValue;
        /// <summary>
        /// Every macro, rule and property write throws, because values on this side only mirror the
        /// host.
        /// </summary>
        public override void set_MacroWert(clsDataKonfig _inputDK, object Value) => throw HostOnly();
        public override object? get_RegelWert(string _sName, bool CreateDK, bool asTemp, bool history, int timePeriod, int valuetyp, string einheit, string basicValue, double maxValue, double minValue, double valueChangeRange, long valueChangeTimeRange, bool onlyOnChange, long MaxHistoryCount, string bez, int dezimalen) => Wert(_sName);
        public override void set_RegelWert(string _sName, bool CreateDK, bool asTemp, bool history, int timePeriod, int valuetyp, string einheit, string basicValue, double maxValue, double minValue, double valueChangeRange, long valueChangeTimeRange, bool onlyOnChange, long MaxHistoryCount, string bez, int dezimalen, object Value) => throw HostOnly();
        public override int DBWDKSetProperty(ref clsDataKonfig dkobj, ref Dictionary<clsDataKonfig.enumDKProperties, object> ChangeDict) => throw HostOnly();
        #endregion

        #region Logs
        /// <summary>
        /// Appends, then drops the oldest entries until the count fits HostLogLimit. With a limit
        /// of 3 and 3 entries, adding a fourth removes index 0. A limit of zero or less keeps every
        /// entry.
        /// </summary>
        public override void AddHostLogMessage(string message, DateTime? timestamp = null)
        {
            lock (_HostLogLock)
            {
                HostLogs.Add(new clsHostLogMessage(message, timestamp));
                while (HostLogLimit > 0 && HostLogs.Count > HostLogLimit) HostLogs.RemoveAt(0);
            }
        }

        public override void ClearHostLogMessages()
        {
            // Takes the same lock as the add, so a clear cannot interleave with the trimming loop.
            lock (_HostLogLock) HostLogs.Clear();
        }

        /// <summary>
        /// Trims against BackgroundLogLimit under its own lock, in the same way as the host log.
        /// </summary>
        public override void AddBackgroundLogMessage(clsDateString message)
        {
            lock (_BackgroundLogsLock)
            {
                BackgroundLogs.Add(message);
                while (BackgroundLogLimit > 0 && BackgroundLogs.Count > BackgroundLogLimit) BackgroundLogs.RemoveAt(0);
            }
        }

        public override void ClearBackgroundLogMessage()
        {
            // Shares the add's lock so a clear cannot interleave with the trimming loop.
            lock (_BackgroundLogsLock) BackgroundLogs.Clear();
        }

        public override void TryDKLog(string LogMessage) => _Logger.LogInfo(LogMessage);
        public override void LogMacro(string myS) => _Logger.LogInfo(myS);
        public override void ErrorLogForMacros(Exception myEx) => _Logger.LogError(myEx);
        public override void LogErrorForRegeln(Exception myex) => _Logger.LogError(myex);
        /// <summary>
        /// Trim drops the leading space when no custom date is given, so "" and "on" log as "on".
        /// </summary>
        public override void DoActivityLog(string _Wert, string _CustomDate = "") => _Logger.LogInfo($"{_CustomDate} {_Wert}".Trim());
        /// <summary>
        /// Formats a change such as "Temp: 20 -&gt; 21", with the optional date put in front by
        /// DoActivityLog.
        /// </summary>
        public override void DoActivityLogDKChange(string _DKName, string _fromValue, string _toValue, string _CustomDate = "") => DoActivityLog($"{_DKName}: {_fromValue} -> {_toValue}", _CustomDate);
        #endregion

        #region Nothing runs on the viewer's side
        /// <summary>
        /// An empty port string, since no UDP sender exists on this side.
        /// </summary>
        public override string SiMon_UDP_Sender_Port => "";
        /// <summary>
        /// Startup, image creation and macro cancellation are no-ops, so callers can invoke them
        /// without effect.
        /// </summary>
        public override void StartupFunction() { }
        public override void CheckImageCreation() { }
        public override void DBWCancelMacros() { }
        public override void DBWCancelSingleMacro(string sName) { }
        /// <summary>
        /// Every register and deregister overload returns false: no trigger is ever registered or
        /// removed here.
        /// </summary>
        public override bool DBWregisterMacroTrigger(string dk, string macro, bool skipIfRegistered = true) => false;
        public override bool DBWregisterMacroTrigger(clsDataKonfig dk, clsMacro macro, bool skipIfRegistered = true) => false;
        public override bool DBWregisterMacroTrigger(clsDataKonfig dk, string macro, bool skipIfRegistered = true) => false;
        public override bool DBWregisterMacroTrigger(string dk, clsMacro macro, bool skipIfRegistered = true) => false;
        public override bool DBWderegisterMacroTrigger(clsDataKonfig dk, clsMacro macro) => false;
        public override bool DBWderegisterMacroTrigger(string dk, clsMacro macro) => false;
        public override bool DBWderegisterMacroTrigger(clsDataKonfig dk, string macro) => false;
        public override bool DBWderegisterMacroTrigger(string dk, string macro) => false;
        #endregion

        #region DB objects
        /// <summary>
        /// Disposes the object if present and nulls the caller's reference through ref, so a
        /// released object is not reused. Null input is accepted.
        /// </summary>
        public override void DBWReleaseDBObject(ref DbConnection someConnection) { someConnection?.Dispose(); someConnection = null!; }
        public override void DBWReleaseDBObject(ref DbCommand someCommand) { someCommand?.Dispose(); someCommand = null!; }
        public override void DBWReleaseDBObject(ref DbDataReader someReader) { someReader?.Dispose(); someReader = null!; }
        /// <summary>
        /// Database commands, queries, user management, init info and exports all need the host's
        /// connection, so each throws.
        /// </summary>
        public override DbCommand DBWGetDBCommand() => throw HostOnly();
        public override DbParameter DBWGetDBParameter(string paramName, object paramValue) => throw HostOnly();
        public override void DBWSQLDeleteAllFromTable(string tablename, DBConnectionType ConnType = DBConnectionType.ConfigConnection) => throw HostOnly();
        public override DbDataReader DBWSQLExecuteReader(string _statement, ref DbCommand commandobj, DBConnectionType ConnType = DBConnectionType.ConfigConnection) => throw HostOnly();
        public override int DBWSQLExecuteNonQuery(string _statement, DBConnectionType ConnType = DBConnectionType.ConfigConnection, List<DbParameter>? SQLParameters = null) => throw HostOnly();
        public override int DBWSQLExecuteNonQuery(ref DbCommand commandobj, DBConnectionType ConnType = DBConnectionType.ConfigConnection) => throw HostOnly();
        public override int DBWSQLExecuteScalar(string _statement, DBConnectionType ConnType = DBConnectionType.ConfigConnection, List<DbParameter>? SQLParameters = null) => throw HostOnly();
        public override int DBWSQLExecuteScalar(ref DbCommand commandobj, DBConnectionType ConnType = DBConnectionType.ConfigConnection) => throw HostOnly();
        public override strctDBWResult DBWUpdateOrCreateSiMonUser(clsUser UserObj, string UserPass = "") => throw HostOnly();
        public override bool DBWVerifyUser(string username, string userpass) => throw HostOnly();
        public override clsIniOutput DBWgetFullInitInfo() => throw HostOnly();
        public override void DoExport(clsExport export) => throw HostOnly();
        #endregion

        #region Host services
        /// <summary>
        /// HTTP, FTP, push, mail, weather and UDP requests throw here, so scripts needing them must
        /// run on the host.
        /// </summary>
        public override string DBWHTTPRequest(string _uri, string _method = "GET", List<(string, string)>? _header = null, byte[]? _stream = null, string _contentType = "application/x-www-form-urlencoded") => throw HostOnly();
        public override Stream DBWFTPStream(string _uri, string _user, string _pass) => throw HostOnly();
        public override bool DBWFTPUpload(string _uri, string _user, string _pass, string _remotepath, byte[] _data) => throw HostOnly();
        public override bool DBWFTPUpload(string _uri, string _user, string _pass, string _remotepath, string _localfile) => throw HostOnly();
        public override bool DBWSendOneSignalNotification(Dictionary<string, string> Headers, Dictionary<string, string> Contents, List<string>? Tags = null, List<string>? Users = null, List<string>? Segments = null) => throw HostOnly();
        public override bool DBWSendPushNotification(string header, string content, PushTarget targets) => throw HostOnly();
        public override void SendMacroMail(string bodyText, string to, string subject = "Kein Betreff") => throw HostOnly();
        public override void MacroWetter(string sName, string longitude, string latitude) => throw HostOnly();
        public override void UDPSend(string stringToSend, int targetport, string targetIP, string LocalIP = "255.255.255.255", int Crypt = 0, int SourcePort = 0) => throw HostOnly();
        public override void UDPSend(string stringToSend, string targetip, string sname) => throw HostOnly();
        public override void UPDEmfaengerAnlegen(string sname, string ip, int port, string refnames = "", int aktiv = 1, int crypt = 0) => throw HostOnly();
        /// <summary>
        /// German and English names for sunrise, sunset, noon, sun height and direction all throw
        /// alike.
        /// </summary>
        public override DateTime Sonnenaufgang(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override DateTime Sunrise(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override DateTime Sonnenuntergang(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override DateTime Sunset(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override DateTime Mittagszeit(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override DateTime Noon(DateTime day, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override double Sonnenhoehe(DateTime time, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override double SunHeight(DateTime time, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override double Sonnenrichtung(DateTime time, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        public override double SunDirection(DateTime time, double longitude, double latitude, TimeZoneInfo? timezone = null) => throw HostOnly();
        /// <summary>
        /// Load profile creation, calculation, lookup and chart generation belong to the host and
        /// throw.
        /// </summary>
        public override void ErzeugeLastgang(string lastgangSName, string refSName, string bez = "", clsLastgang.CalculationMode mode = clsLastgang.CalculationMode.SevenDays24HoursPerWeek, DateTime von = default, DateTime bis = default, int autocalc = 0) => throw HostOnly();
        public override void BerechneLastgang(string lastgangSName) => throw HostOnly();
        public override double LastgangWert(string lastgangSName, DateTime abfrageDatum) => throw HostOnly();
        public override void ErstelleDiagramm(string lastgangSName, string diagrammDKSName) => throw HostOnly();
        #endregion
    }
}
