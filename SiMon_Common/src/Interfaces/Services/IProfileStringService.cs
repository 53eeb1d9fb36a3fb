using SiMon_Common.Models;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Parses profile strings: a display name (simple) or "user@host[:port]/0|1" (extended).
/// </summary>
public interface IProfileStringService
{
    bool IsSimpleMatch(string profileString);
    bool IsExtendedMatch(string profileString);

    /// <summary>
    /// Returns the parts of an extended profile string, or null if it is none.
    /// </summary>
    ProfileParams? GetExtendedMatch(string profileString);
}
