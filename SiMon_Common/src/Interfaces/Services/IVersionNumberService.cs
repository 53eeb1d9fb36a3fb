using SiMon_Common.Models;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Compares the local assembly version with the one the update server publishes.
/// </summary>
public interface IVersionNumberService
{
    /// <summary>
    /// Returns both versions, or null if either could not be determined.
    /// </summary>
    Task<VersionUpdate?> CheckViewerUpdateAvailable(string networkName);
    Task<VersionUpdate?> CheckDevOpsUpdateAvailable(string networkName);

    Task<Version?> GetOnlineVersion(Uri uri);
    Version? GetLocalAssemblyVersion();
    string? GetLocalAssemblyCompanyInfo();
    string? GetLocalAssemblyCopyrightInfo();
}
