/*
 * Classifies datakonfigs from the cache purely by their sName. Exact-name sets, name prefixes and
 * a leading '@' sign decide whether a datakonfig is unsafe, safe, user-created, system-created or
 * a trigger. Each Get method copies all cache values into a list and filters it with the matching
 * Is method. A second part maps a numeric debug level to the names that must not be pushed to the
 * client. All lookup sets are static and built once by the Init methods, and an instance holds
 * only the cache passed to its constructor.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces;

namespace SiMon_Common.Services;

/// <summary>
/// Service to help with retrieving datakonfigs based on their names. Useful when not all datakonfigs are to be displayed
/// </summary>
public class DataKonfigNameService : IDataKonfigNameService
{
    // Certain datakonfig names start with certain words
    private const string _PageConfigDKPrefix = "xNetMacroEditorConfig_Page_";
    private const string _MacroOutputDKPrefix = "xEDT_";
    private const string _ValueViewerConfigDKPrefix = "xVV_";

    /// <summary>
    /// Safe '@' names are exactly the trigger names, built as a separate set by InitSafeSystemDKs;
    /// membership is an exact, case-sensitive match.
    /// </summary>
    private static readonly HashSet<string> _SafeSystemDKsStartingWithAtSign = InitSafeSystemDKs();
    private static readonly HashSet<string> _TriggerDKs = InitTriggerDKs();
    private static readonly HashSet<string> _UnsafeSystemDKsNotStartingWithAtSign = InitUnsafeSystemDKs();

    // DKs, which should be visible only for certain debug levels
    private static readonly HashSet<string> _DebugLevelDks_Errors = new HashSet<string>() { "@systemErrorMessage" };
    private static readonly HashSet<string> _DebugLevelDks_Infos = new HashSet<string>() { "@systemmessage" };

    private static readonly HashSet<string> _DebugLevelDks_Diagnostics = new HashSet<string>()
    {
        "@DBStackCount", "@UDPListCountHost", "@BWCountMacros", "@BWCountFormeln", "@BWCountRegeln",
    }; // Datakonfigs, which should be visible only for certain debug levels

    /// <summary>
    /// Static initializers run in textual order, so this must stay below the three debug-level sets
    /// it reads. If it moved above them, InitDebugLevelDKDictionary would pass null to UnionWith
    /// and the type initializer would fail.
    /// </summary>
    private static readonly Dictionary<int, HashSet<string>> _DebugLevelDks = InitDebugLevelDKDictionary();

    private readonly clsCacheBase _Cache;

    public DataKonfigNameService(clsCacheBase cache)
    {
        _Cache = cache;
    }

    public List<clsDataKonfig> GetUnsafeDataKonfigs()
    {
        // Each call scans the whole cache once and returns a new list, so later cache changes are
        // not reflected in a list already returned.
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigUnsafe(x)).ToList();
    }

    public List<clsDataKonfig> GetSafeDataKonfigs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigSafe(x)).ToList();
    }

    public List<clsDataKonfig> GetUserCreatedDataKonfigs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigUserCreated(x)).ToList();
    }

    public List<clsDataKonfig> GetSystemCreatedDataKonfigs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigSystemCreated(x)).ToList();
    }

    public List<clsDataKonfig> GetTriggerDKs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigTriggerDK(x)).ToList();
    }

    public List<clsDataKonfig> GetPageConfigDKs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsPageConfigDK(x.sName)).ToList();
    }

    /// <summary>
    /// Determines if a datakonfig should not be visible anywhere
    /// </summary>
    public bool IsDataKonfigUnsafe(clsDataKonfig? dk)
    {
        // Null or blank names are neither unsafe nor safe, so they drop out of both Get lists.
        if (dk == null)
            return false;

        var dksname = dk.sName;

        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // An '@' name is decided here and never reaches the later checks: "@Jahr" is in the safe
        // set so it is not unsafe, while "@systemmessage" is not in it, so it is unsafe.
        if (IsStartingWithAtSign(dksname))
            return !IsSafeToUseSystemDKStartingWithAtSign(dksname);
        // Non-'@' names are unsafe when listed exactly, as "Push", or when they carry the
        // page-config, macro-output or value-viewer prefix, as "xEDT_Result".
        if (IsUnsafeToUseSystemDK(dksname))
            return true;
        if (IsPageConfigDK(dksname))
            return true;
        if (IsMacroOuputDK(dksname))
            return true;
        if (IsValueViewerConfigDK(dksname))
            return true;

        return false;
    }

    /// <summary>
    /// Determines if a datakonfig can be visible and deleted even without a remote debugging session
    /// </summary>
    public bool IsDataKonfigSafe(clsDataKonfig? dk)
    {
        if (dk == null)
            return false;

        var dksname = dk.sName;

        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // For any non-blank name this returns the opposite of IsDataKonfigUnsafe, since both run
        // the same checks with inverted outcomes.
        if (IsStartingWithAtSign(dksname))
            return IsSafeToUseSystemDKStartingWithAtSign(dksname);
        if (IsUnsafeToUseSystemDK(dksname))
            return false;

        if (IsPageConfigDK(dksname))
            return false;
        if (IsMacroOuputDK(dksname))
            return false;
        if (IsValueViewerConfigDK(dksname))
            return false;

        return true;
    }

    /// <summary>
    /// User is creating this
    /// </summary>
    public bool IsDataKonfigUserCreated(clsDataKonfig? dk)
    {
        if (dk == null)
            return false;

        var dksname = dk.sName;

        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // Every '@' name counts as not user-created here, including safe trigger names such as
        // "@Tag".
        if (IsStartingWithAtSign(dksname))
            return false;
        if (IsUnsafeToUseSystemDK(dksname))
            return false;

        if (IsPageConfigDK(dksname))
            return false;
        if (IsMacroOuputDK(dksname))
            return false;
        if (IsValueViewerConfigDK(dksname))
            return false;

        return true;
    }

    public bool IsDataKonfigSystemCreated(clsDataKonfig? dk)
    {
        if (dk == null)
            return false;

        var dksname = dk.sName;

        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // After the blank guard this is only the negation, so system-created covers every '@'
        // name, the listed system names and the three prefixes.
        return !IsDataKonfigUserCreated(dk);
    }

    public bool IsDataKonfigTriggerDK(clsDataKonfig? dk)
    {
        if (dk == null)
            return false;

        var dksname = dk.sName;

        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // Trigger membership is exact and case-sensitive, so "@tag" is not a trigger.
        return IsTriggerDK(dksname);
    }

    private static bool IsStartingWithAtSign(string dksname) => dksname.StartsWith('@');
    private static bool IsSafeToUseSystemDKStartingWithAtSign(string dksname) =>
        _SafeSystemDKsStartingWithAtSign.Contains(dksname);
    private static bool IsUnsafeToUseSystemDK(string dksname) =>
        _UnsafeSystemDKsNotStartingWithAtSign.Contains(dksname);
    private static bool IsPageConfigDK(string dksname) => dksname.StartsWith(_PageConfigDKPrefix);

    private static bool IsMacroOuputDK(string dksname) => dksname.StartsWith(_MacroOutputDKPrefix);

    private static bool IsValueViewerConfigDK(string dksname) => dksname.StartsWith(_ValueViewerConfigDKPrefix);

    private static bool IsTriggerDK(string dksname) => _TriggerDKs.Contains(dksname);

    private static HashSet<string> InitSafeSystemDKs()
    {
        var result = new HashSet<string>();
        var triggerDKs = InitTriggerDKs();

        // The union goes into a fresh set, so this set is a distinct instance from _TriggerDKs,
        // each built by its own InitTriggerDKs call.
        result.UnionWith(triggerDKs);
        return result;
    }

    private static HashSet<string> InitTriggerDKs()
    {
        return new HashSet<string>()
        {
            "@DateTime",
            "@Jahr",
            "@Monat",
            "@Tag",
            "@Stunde",
            "@Minute",
            "@Sekunde",
            "@100Ms",
            "@Datum",
            "@UhrzeitMinute",
            "@UhrzeitSekunde",
            "@Ticks",
            "@TicksMinuten",
            "@OnStartUp",
            "@OnStartUp+10",
            "@OnStartUp+30",
            "@OnStartUp+60",
            "@OnStartUp+300",
        };
    }

    /// <summary>
    /// Datakonfigs for which the system can have a negative outcome if the user modifies/removes them
    /// The datakonfigs displayed in DataKonfig Verwaltung in the Web app
    /// </summary>
    private static HashSet<string> InitUnsafeSystemDKs()
    {
        return new HashSet<string>()
        {
            "Push",
            "FehlerFormel",
            "FehlerMacro",
            "FehlerRegel",
            "xSmartGrid",
            "xNetCommandLineExecute",
            "xNetSqlExecute",
            "xNetMacroEditorConfig",
            "xNetPackageManagerConfig",
            "xNetStartUpLog",
            "xNetPushHostLogs",
            "xNetMacroEditorPages",
            "xUserCreatedDataKonfigs",
        };
    }

    /// <summary>
    /// Based on the debug level, we decide whether we should send the values over to the client. Otherwise, it will just consume bandwidth and processing
    /// </summary>
    public bool ShouldDataKonfigBePushed(clsDataKonfig? dk, int debugLevel)
    {
        // A null datakonfig is never pushed; otherwise the decision rests on its name alone.
        if (dk == null)
            return false;

        var dksname = dk.sName;

        return ShouldDataKonfigBePushed(dksname, debugLevel);
    }

    /// <summary>
    /// Based on the debug level, we decide whether we should send the values over to the client. Otherwise, it will just consume bandwidth and processing
    /// </summary>
    public bool ShouldDataKonfigBePushed(string dksname, int debugLevel)
    {
        if (string.IsNullOrWhiteSpace(dksname))
            return false;

        // Levels without an entry, such as 7 or -1, withhold nothing, so every non-blank name is
        // pushed.
        if (!_DebugLevelDks.TryGetValue(debugLevel, out var disallowedSnames))
            return true;

        // LINQ Contains with an ordinal case-insensitive comparer scans the set linearly and
        // ignores the set's own comparer, so "@SystemMessage" is still withheld at level 5.
        return !disallowedSnames.Contains(dksname, StringComparer.OrdinalIgnoreCase);
    }

    private static Dictionary<int, HashSet<string>> InitDebugLevelDKDictionary()
    {
        // The sets list names to withhold, not to send: level 0 withholds all seven names, 1
        // diagnostics and infos, 2 diagnostics and errors, 3 diagnostics only, 4 infos and errors,
        // 5 infos only and 6 errors only. "@systemErrorMessage" is therefore pushed at levels 1, 3
        // and 5.
        var result = new Dictionary<int, HashSet<string>>();

        var pushAll = new HashSet<string>();
        pushAll.UnionWith(_DebugLevelDks_Diagnostics);
        pushAll.UnionWith(_DebugLevelDks_Infos);
        pushAll.UnionWith(_DebugLevelDks_Errors);

        result.Add(0, pushAll);

        var pushAllButDiagnostics = new HashSet<string>();
        pushAllButDiagnostics.UnionWith(_DebugLevelDks_Diagnostics);
        pushAllButDiagnostics.UnionWith(_DebugLevelDks_Infos);
        result.Add(1, pushAllButDiagnostics);

        var hideInformations = new HashSet<string>();
        hideInformations.UnionWith(_DebugLevelDks_Diagnostics);
        hideInformations.UnionWith(_DebugLevelDks_Errors);
        result.Add(2, hideInformations);

        // Levels 3, 5 and 6 store the static category sets themselves, not copies, so these
        // entries and those fields are the same objects.
        result.Add(3, _DebugLevelDks_Diagnostics);

        var pushErrorsAndInfos = new HashSet<string>();
        pushErrorsAndInfos.UnionWith(_DebugLevelDks_Infos);
        pushErrorsAndInfos.UnionWith(_DebugLevelDks_Errors);

        result.Add(4, pushErrorsAndInfos);

        result.Add(5, _DebugLevelDks_Infos);

        result.Add(6, _DebugLevelDks_Errors);
        return result;
    }
}
