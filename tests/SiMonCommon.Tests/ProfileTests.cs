/*
 * Checks two parts of user profiles: how ProfileStringService tells the extended
 * login@host:port/type form from a plain profile name, and how DefaultCredentialService moves a
 * password from a profile's simple-hash key to its advanced-hash key and later clears its own
 * entries.
 */
using SiMon_Classes;
using SiMon_Common.Services;
using Xunit;

namespace SiMonCommon.Tests;

public class ProfileTests
{
    [Fact]
    public void ProfileString_ParsesExtendedForm_ElseOnlySimple()
    {
        var service = new ProfileStringService();
        var group = service.GetExtendedMatch("anna@plant1:8080/1")!;
        Assert.Equal(("anna", "plant1", UserProfileType.Group, 8080), (group.LoginName, group.HostIdentifier, group.ProfileType, group.Port));
        var user = service.GetExtendedMatch("bob@plant2/0")!;
        // Without a ':port' part the port falls back to 80, and type digit 0 maps to User.
        Assert.Equal((UserProfileType.User, 80), (user.ProfileType, user.Port));

        Assert.True(service.IsSimpleMatch("My profile"));
        Assert.False(service.IsExtendedMatch("My profile"));
        // Type digit 2 is not accepted, so the extended parse returns null instead of a profile.
        Assert.Null(service.GetExtendedMatch("anna@plant1/2"));
        Assert.False(service.IsSimpleMatch(" "));
    }

    [Fact]
    public void Credentials_FoundUnderSimpleHash_AreMigratedAndRemovedByPrefix()
    {
        var handler = new DictionaryCredentialHandler();
        var service = new DefaultCredentialService(handler);
        var profile = clsUserProfile.CreateUser("anna", "plant1", false, "", "", true);
        handler.Stored["SiMonEnv//" + profile.GetSimpleHash()] = "old";
        handler.Stored["Other//x"] = "keep";

        // The password exists only under the simple-hash key, and reading it also writes it under
        // the advanced-hash key, as the next assert shows.
        Assert.True(service.TryReadCredentials(profile, out var password));
        Assert.Equal("old", password);
        Assert.Equal("old", handler.Stored["SiMonEnv//" + profile.GetAdvancedHash()]);

        service.WriteCredentials(profile, "new");
        Assert.Equal("new", service.ReadCredentials(profile));
        service.RemoveStoredCredentials();
        Assert.Null(service.ReadCredentials(profile));
        // Removal deletes every 'SiMonEnv//' key, both hashes included, and leaves keys with other
        // prefixes alone.
        Assert.Equal(["Other//x"], handler.Stored.Keys);
    }
}
