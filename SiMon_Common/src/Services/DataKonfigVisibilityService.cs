/*
 * Decides from a datakonfig's sName whether it may be shown and whether it was created by a user.
 * The decision uses the leading '@' sign, two static name sets and two name prefixes. The Get
 * methods copy every cache value into a new list and filter it with the matching Is method. The
 * name sets are static and built once, and an instance holds only the cache it filters.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces;
using SiMon_Common.Interfaces.Services;

namespace SiMon_Common.Services;

/// <summary>
/// Service to help with retrieving datakonfigs based on their names. Useful when not all datakonfigs are to be displayed
/// </summary>
public class DataKonfigVisibilityService : IDataKonfigVisibilityService
{
    // Certain datakonfig names start with certain words
    private const string _PageConfigDKPrefix = "xNetMacroEditorConfig_Page_";
    private const string _MacroOutputDKPrefix = "xEDT_";

    /// <summary>
    /// '@' names are safe only when they appear here exactly, matched case-sensitively; all other
    /// '@' names are hidden.
    /// </summary>
    private static HashSet<string> _SafeSystemDKsStartingWithAtSign = InitSafeSystemDKs();
    private static HashSet<string> _UnsafeSystemDKsNotStartingWithAtSign = InitUnsafeSystemDKs();

    private readonly clsCacheBase _Cache;

    public DataKonfigVisibilityService(clsCacheBase cache)
    {
        _Cache = cache;
    }

    public List<clsDataKonfig> GetSafeToUseDataKonfigs()
    {
        // Each call scans the full cache, and later cache changes do not touch a list already
        // returned.
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigSafe(x)).ToList();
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

        // An '@' name is settled here and skips the later checks: "@Jahr" is safe, while
        // "@systemmessage" is not.
        if (IsStartingWithAtSign(dksname))
            return IsSafeToUseSystemDKStartingWithAtSign(dksname);
        // Other names are hidden when listed exactly, as "FehlerMacro", or when they start with
        // the page-config or macro-output prefix, as "xEDT_Out"; any other name, such as
        // "Temperatur1", is safe.
        if (IsUnsafeToUseSystemDK(dksname))
            return false;

        if (IsPageConfigDK(dksname))
            return false;
        if (IsMacroOuputDK(dksname))
            return false;

        return true;
    }

    public List<clsDataKonfig> GetUserCreatedDataKonfigs()
    {
        var allDks = _Cache.NewDKCacheDictionary.Select(x => x.Value).ToList();
        return allDks.Where(x => IsDataKonfigUserCreated(x)).ToList();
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

        // Unlike IsDataKonfigSafe, this rejects every '@' name, so a trigger name such as "@Tag"
        // counts as safe but not as user-created.
        if (IsStartingWithAtSign(dksname))
            return false;
        if (IsUnsafeToUseSystemDK(dksname))
            return false;

        if (IsPageConfigDK(dksname))
            return false;
        if (IsMacroOuputDK(dksname))
            return false;

        return true;
    }

    private static bool IsStartingWithAtSign(string dksname) => dksname.StartsWith("@");
    private static bool IsSafeToUseSystemDKStartingWithAtSign(string dksname) =>
        _SafeSystemDKsStartingWithAtSign.Contains(dksname);
    private static bool IsUnsafeToUseSystemDK(string dksname) =>
        _UnsafeSystemDKsNotStartingWithAtSign.Contains(dksname);
    private static bool IsPageConfigDK(string dksname) => dksname.StartsWith(_PageConfigDKPrefix);

    private static bool IsMacroOuputDK(string dksname) => dksname.StartsWith(_MacroOutputDKPrefix);

    private static HashSet<string> InitSafeSystemDKs()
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
        };
    }
}
