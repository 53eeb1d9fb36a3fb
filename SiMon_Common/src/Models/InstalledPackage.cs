namespace SiMon_Common.Models;

/// <summary>
/// A locally installed package: its identifier, version and install path.
/// </summary>
public record InstalledPackage(string Identifier, string Version, string InstallPath);
