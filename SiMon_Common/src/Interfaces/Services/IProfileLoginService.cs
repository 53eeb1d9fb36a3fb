using System.Threading.Tasks;
using SiMon_Classes;
using SiMon_Common.Models;
using GalreRio;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Logs a user in by profile or profile name; passing null for options selects default host login
/// options.
/// </summary>
public interface IProfileLoginService
{
    /// <summary>
    /// Tries to log a user in by a user profile name. Returns the login results.
    /// </summary>
    Task<ProfileLoginResults> LoginProfileByProfileName(string profileString, clsHostLoginOptions options = null);

    /// <summary>
    /// Tries to log a user in by a profile. Returns the login results.
    /// </summary>
    Task<ProfileLoginResults> LoginProfile(clsUserProfile profile, clsHostLoginOptions options = null);
}
