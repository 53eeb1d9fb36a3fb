/*
 * Answers role questions about a user profile by finding the cached user whose Benutzername
 * matches the profile's login name, then checking that user's rights fields. An admin has _Admin
 * or _SysAdmin in rightConfigView. DevOps covers admins plus users whose rightCalcView equals 1. A
 * blank login name or no cached match makes both checks false.
 */
using SiMon_Common.Interfaces.Services;
using SiMon_Classes;

namespace SiMon_Common.Services;

public class ProfileInformationService : IProfileInformationService
{
    private readonly clsCacheBase _Cache;

    public ProfileInformationService(clsCacheBase cache)
    {
        _Cache = cache;
    }

    public bool IsAdministratorUserProfile(clsUserProfile profile)
    {
        if (!TryFindCachedUser(profile, out var cachedUser) || cachedUser is null)
            return false;

        return IsAdminUser(cachedUser);
    }

    public bool IsDevOpsUserProfile(clsUserProfile profile)
    {
        if (!TryFindCachedUser(profile, out var cachedUser) || cachedUser is null)
            return false;

        if (IsAdminUser(cachedUser))
           return true;

        return IsDevOpsUser(cachedUser);
    }

    public bool IsAdminUser(clsUser user)
        => user.rightConfigView == clsUser.UserTyp._Admin || user.rightConfigView == clsUser.UserTyp._SysAdmin;

    public bool IsDevOpsUser(clsUser user)
        => user.rightCalcView == 1;

    private bool TryFindCachedUser(clsUserProfile profile, out clsUser? user)
    {
        user = null;

        string loginname = profile.LoginName;
        if (string.IsNullOrWhiteSpace(loginname))
            return false;

        // Takes the first match and scans the cache's user list on every call.
        user = _Cache.CachedUser.Where(x => x.Benutzername.EqualTo(loginname)).FirstOrDefault();
        return user != null;
    }
}
