using SiMon_Classes;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Derives admin and DevOps roles from a profile username or from user authorization.
/// </summary>
public interface IProfileInformationService
{
    /// <summary>
    /// Checks, whether the given profile is an administrator profile based the username.
    /// </summary>
    bool IsAdministratorUserProfile(clsUserProfile profile);

    /// <summary>
    /// Checks, whether the given user has administrator authorization.
    /// </summary>
    bool IsAdminUser(clsUser user);

    /// <summary>
    /// Checks, whether the given user has DevOps authorization.
    /// </summary>
    bool IsDevOpsUser(clsUser user);

    /// <summary>
    /// Checks, whether the given profile is a DevOps profile based on the username.
    /// </summary>
    bool IsDevOpsUserProfile(clsUserProfile profile);
}
