/*
 * Holds two versions; UpdateAvailable is true only when the updated version is strictly newer, for
 * example 1.2 against 1.3.
 */
namespace SiMon_Common.Models;

public class VersionUpdate
{
    public Version CurrentVersion { get; }
    public Version UpdatedVersion { get; }

    public bool UpdateAvailable => CurrentVersion < UpdatedVersion;

    public VersionUpdate(Version currentVersion, Version updatedVersion)
    {
        CurrentVersion = currentVersion;
        UpdatedVersion = updatedVersion;
    }

}
