namespace SiMon_Common.Enums;

/// <summary>
/// Distinguishes the kinds of dependency that can be reported as missing.
/// </summary>
public enum MissingDependencyType
{
    /// <summary>
    /// Tells, that the dependency is a nuget package.
    /// </summary>
    Package,

    /// <summary>
    /// Tells, that the dependency is the version of the host application.
    /// </summary>
    HostVersion
}
