/*
 * Checks how the DataKonfig name, visibility and profile services classify entries read from a
 * cache built by TestSupport. Each test builds its own cache with six names, so no state is shared
 * between tests. The name sets are compared after sorting, so the order in which a service returns
 * them does not matter.
 */
using SiMon_Classes;
using SiMon_Common.Services;
using Xunit;

namespace SiMonCommon.Tests;

public class DataKonfigTests
{
    /// <summary>
    /// The names mix a plain user name, '@' names and 'x' names, so that every classification has
    /// members on both sides.
    /// </summary>
    private static readonly string[] _Names = ["Temp", "@Minute", "@systemmessage", "Push", "xEDT_out", "xNetMacroEditorConfig_Page_1"];

    private static clsCacheBase CacheWithDKs()
    {
        var cache = TestSupport.NewCache();
        foreach (var name in _Names)
        {
            var dk = new clsDataKonfig { sName = name };
            // The cache is filled through DKCacheAdd, as the services read it.
            cache.DKCacheAdd(ref dk);
        }
        return cache;
    }

    /// <summary>
    /// Sorted with the default string comparer so that the expected arrays can be written in a
    /// fixed order.
    /// </summary>
    private static string[] Names(IEnumerable<clsDataKonfig> dks) => dks.Select(x => x.sName).Order().ToArray();

    [Fact]
    public void NameService_SortsDKsByName_AndWithholdsDebugDKsByLevel()
    {
        var service = new DataKonfigNameService(CacheWithDKs());
        Assert.Equal(["@Minute", "Temp"], Names(service.GetSafeDataKonfigs()));
        Assert.Equal(["@systemmessage", "Push", "xEDT_out", "xNetMacroEditorConfig_Page_1"], Names(service.GetUnsafeDataKonfigs()));
        Assert.Equal(["Temp"], Names(service.GetUserCreatedDataKonfigs()));
        // Five system-created entries are every name except "Temp".
        Assert.Equal(5, service.GetSystemCreatedDataKonfigs().Count);
        Assert.Equal(["@Minute"], Names(service.GetTriggerDKs()));
        Assert.Equal(["xNetMacroEditorConfig_Page_1"], Names(service.GetPageConfigDKs()));
        Assert.True(service.IsDataKonfigUnsafe(new clsDataKonfig { sName = "xVV_layout" }));

        Assert.False(service.ShouldDataKonfigBePushed("@SYSTEMMESSAGE", 0));
        // "@systemmessage" is pushed at level 3 but not at level 0, and "@DBStackCount" needs more
        // than level 3 and is pushed at 7.
        Assert.True(service.ShouldDataKonfigBePushed("@systemmessage", 3));
        Assert.False(service.ShouldDataKonfigBePushed("@DBStackCount", 3));
        Assert.True(service.ShouldDataKonfigBePushed("@DBStackCount", 7));
        // A blank name is not pushed even at level 7.
        Assert.False(service.ShouldDataKonfigBePushed(" ", 7));
    }

    [Fact]
    public void VisibilityService_ShowsSafeAndUserCreatedDKs()
    {
        var service = new DataKonfigVisibilityService(CacheWithDKs());
        Assert.Equal(["@Minute", "Temp"], Names(service.GetSafeToUseDataKonfigs()));
        Assert.Equal(["Temp"], Names(service.GetUserCreatedDataKonfigs()));
        // A null entry counts as not safe rather than throwing.
        Assert.False(service.IsDataKonfigSafe(null));
    }

    [Fact]
    public void ProfileInformation_ReadsRightsOfTheCachedUser()
    {
        var cache = TestSupport.NewCache();
        cache.CachedUser.Add(new clsUser { Benutzername = "anna", rightConfigView = clsUser.UserTyp._SysAdmin });
        cache.CachedUser.Add(new clsUser { Benutzername = "bob", rightConfigView = clsUser.UserTyp._Konfig, rightCalcView = 1 });
        cache.CachedUser.Add(new clsUser { Benutzername = "carl", rightConfigView = clsUser.UserTyp._Konfig });
        var service = new ProfileInformationService(cache);
        (bool, bool) Rights(string login)
        {
            var profile = clsUserProfile.CreateUser(login, "plant1", false, "", "", true);
            return (service.IsAdministratorUserProfile(profile), service.IsDevOpsUserProfile(profile));
        }

        // "ANNA" matches the cached "anna", so the user lookup ignores case, and _SysAdmin gives
        // both rights.
        Assert.Equal((true, true), Rights("ANNA"));
        // _Konfig together with rightCalcView 1 gives the DevOps right only, while plain _Konfig
        // and an unknown user give neither.
        Assert.Equal((false, true), Rights("bob"));
        Assert.Equal((false, false), Rights("carl"));
        Assert.Equal((false, false), Rights("dave"));
    }
}
