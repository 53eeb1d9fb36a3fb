using SiMon_Common.Interfaces.Services;
using SiMon_Common.Models;
using System.Reflection;

namespace SiMon_Common.Services;

public class DefaultVersionNumberService : IVersionNumberService
{
    private readonly string _VersionUriFormat;

    private const string _ViewerVersionID = "Viewer";
    private const string _DevOpsVersionID = "DevOps";

    private readonly SiMon_Classes.ILogger _Logger;

    public DefaultVersionNumberService(SiMon_Classes.ILogger logger, string updateAddress = "https://www.updates.example")
    {
        // Placeholder 0 takes the product tag and 1 takes the network name, so tag Viewer with
        // network N requests the update address plus /VersionSimonViewer.php?n=N.
        _VersionUriFormat = updateAddress + "/VersionSimon{0}.php?n={1}";
        // A null logger is rejected here because every failure path logs through it.
        _Logger = logger ?? throw new ArgumentNullException(nameof(logger));
    }

    public async Task<VersionUpdate?> CheckViewerUpdateAvailable(string networkName)
    {
        try
        {
            string httpUri = String.Format(_VersionUriFormat, _ViewerVersionID, networkName);
            return await GetUpdateData(new Uri(httpUri));
        }
        catch (Exception ex)
        {
            _Logger.LogInfo("Failed to evaluate version number.");
            _Logger.LogError(ex);
            return null;
        }
    }

    public async Task<VersionUpdate?> CheckDevOpsUpdateAvailable(string networkName)
    {
        try
        {
            string httpUri = String.Format(_VersionUriFormat, _DevOpsVersionID, networkName);
            return await GetUpdateData(new Uri(httpUri));
        }
        catch (Exception ex)
        {
            _Logger.LogInfo("Failed to evaluate version number.");
            _Logger.LogError(ex);
            return null;
        }
    }

    private async Task<VersionUpdate?> GetUpdateData(Uri uri)
    {
        // GetOnlineVersion catches its own errors and returns null, so a network or parse failure
        // ends at the null check below, not in the callers' catch blocks.
        Version? onlineVersion = await GetOnlineVersion(uri);
        Version? localVersion = GetLocalAssemblyVersion();
        if (onlineVersion is null || localVersion is null)
        {
            _Logger.LogDebug("Local or online version was null");
            return null;
        }

        bool updateNeeded = localVersion < onlineVersion;
        System.Diagnostics.Trace.TraceInformation($"Version check: local: {localVersion} < online: {onlineVersion} = {updateNeeded}");

        return new VersionUpdate(localVersion, onlineVersion);
    }

    public async Task<Version?> GetOnlineVersion(Uri uri)
    {
        try
        {
            using var client = new System.Net.Http.HttpClient();
            client.DefaultRequestHeaders.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)");
            string versionString = await client.GetStringAsync(uri);
            // The response body must be a whole version string such as 2.1.0; other text makes
            // Version.Parse throw, and the catch turns that into null.
            return Version.Parse(versionString);
        }
        catch (Exception ex)
        {
            _Logger.LogInfo("Failed to evaluate version number.");
            _Logger.LogError(ex);
        }

        return null;
    }

    public Version? GetLocalAssemblyVersion()
    {
        // Reads the assembly that holds this class, not the application's entry assembly.
        System.Reflection.Assembly? assembly = System.Reflection.Assembly.GetExecutingAssembly();
        AssemblyName? assemblyName = assembly.GetName();
        return assemblyName.Version;
    }

    public string? GetLocalAssemblyCompanyInfo()
    {
        var assembly = System.Reflection.Assembly.GetExecutingAssembly();
        var assemblyCompanyAttributes = assembly?.GetCustomAttributes(typeof(System.Reflection.AssemblyCompanyAttribute), true);
        if (assemblyCompanyAttributes is not null && assemblyCompanyAttributes.Length > 0)
        {
            // Only the first attribute found is used, and a blank value counts as missing.
            string? companyName = ((System.Reflection.AssemblyCompanyAttribute)assemblyCompanyAttributes[0]).Company;
            if (!string.IsNullOrWhiteSpace(companyName))
                return companyName;
        }

        return null;
    }

    public string? GetLocalAssemblyCopyrightInfo()
    {
        var assembly = System.Reflection.Assembly.GetExecutingAssembly();
        var assemblyCopyrightAttributes = assembly?.GetCustomAttributes(typeof(System.Reflection.AssemblyCopyrightAttribute), true);
        if (assemblyCopyrightAttributes is not null && assemblyCopyrightAttributes.Length > 0)
        {
            string? copyrightInfo = ((System.Reflection.AssemblyCopyrightAttribute)assemblyCopyrightAttributes[0]).Copyright;
            if (!string.IsNullOrWhiteSpace(copyrightInfo))
                return copyrightInfo;
        }

        return null;
    }
}
