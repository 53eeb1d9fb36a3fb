/*
 * Checks DefaultLocalStorageService against the real local storage file: settings, profiles,
 * profile bags, imports and the stored localisation. Keys and names carry fresh GUIDs, and each
 * test deletes its rows or restores the earlier value in a finally block. A new service instance
 * is often created between writing and reading, so a read does not depend on the writer's state.
 * The shared collection keeps these tests from running alongside other tests that use the same
 * file.
 */
using SiMon_Classes;
using SiMon_Common.Services;
using Xunit;

namespace SiMonCommon.Tests;

[Collection(LocalStorageCollection.Name)]
public class LocalStorageTests
{
    /// <summary>
    /// Each call builds a new service, with its own credential handler unless one is passed in.
    /// </summary>
    private static DefaultLocalStorageService NewStorage(DictionaryCredentialHandler? handler = null)
        => new(new DefaultCredentialService(handler ?? new DictionaryCredentialHandler()));

    [Fact]
    public async Task Setting_IsKeptInTheFileInOneRow_AndAMissingOneYieldsTheDefault()
    {
        string key = "test-" + Guid.NewGuid();
        try
        {
            await NewStorage().StoreIntSetting(key, 7);
            // A second int store under the same key replaces the first one.
            await NewStorage().StoreIntSetting(key, 8);
            // The string setting uses the same key but lives in its own table, so it does not
            // clash with the int value.
            await NewStorage().StoreStringSetting(key, "de");
            Assert.Equal(8, await NewStorage().GetStoredTimeoutSetting(key, 10));
            Assert.Equal("de", await NewStorage().GetStoredStringSetting(key, "en"));
            Assert.True(await NewStorage().GetStoredBoolSetting(key, true));

            var file = TestSupport.OpenStorageFile();
            var rows = await file.Table<clsStringIntegerKeyVal>().Where(x => x.Key == key).ToListAsync();
            await file.CloseAsync();
            // Exactly one int row holds 8, so storing the same key again updates the row rather
            // than adding a new one.
            Assert.Equal(8, Assert.Single(rows).Value);
        }
        finally { await TestSupport.DeleteSettingRows(key); }
    }

    [Fact]
    public async Task ProfilesAndBags_RoundTrip()
    {
        var storage = NewStorage();
        var profile = clsUserProfile.CreateUser("test-" + Guid.NewGuid(), "plant1", false, "", "", true);
        var bag = new clsUserProfileBag { BagName = "test-" + Guid.NewGuid(), Profiles = [profile] };
        try
        {
            await storage.UpdateOrInsertUserProfileBag(bag);
            var stored = (await NewStorage().GetUserProfileBags()).Single(x => x.BagName == bag.BagName);
            Assert.Equal(profile, Assert.Single(stored.Profiles));

            // The bag is removed while keeping its profiles, which leaves the profile in the
            // "Default" bag and in the profile container.
            await storage.RemoveStoredProfileBag(stored, deleteContainingProfiles: false);
            Assert.Equal(["Default"], (await storage.GetBagsForProfile(profile)).Select(x => x.BagName));
            Assert.Contains(profile, (await storage.GetUserProfileContainer()).Profiles);
        }
        finally { await storage.RemoveStoredProfile(profile); }
        // Once the profile itself is removed, it is in no list and in no bag.
        Assert.DoesNotContain(profile, await storage.GetUserProfiles());
        Assert.Empty(await storage.GetBagsForProfile(profile));
    }

    [Fact]
    public async Task ImportProfilesAndPasswords_StoresNewOnes_AndKeepsKnownOnes()
    {
        var handler = new DictionaryCredentialHandler();
        var storage = NewStorage(handler);
        var profile = clsUserProfile.CreateUser("test-" + Guid.NewGuid(), "plant1", false, "", "", true);
        // A second profile with the same login name and network.
        var copy = clsUserProfile.CreateUser(profile.LoginName, "plant1", false, "", "", true);
        try
        {
            await storage.ImportProfilesAndPasswords([(profile, "first")]);
            // The second import finds the known profile: no duplicate is added and the password
            // "first" is kept.
            await storage.ImportProfilesAndPasswords([(copy, "second")]);

            Assert.Single(await storage.GetUserProfiles(), x => x.Equals(profile));
            Assert.Equal("first", new DefaultCredentialService(handler).ReadCredentials(profile));
            // The imported profile belongs to exactly one bag.
            Assert.Single(await storage.GetBagsForProfile(profile));
        }
        finally { await storage.RemoveStoredProfile(profile); }
    }

    [Fact]
    public async Task Localisation_IsStoredAndRestored_EnglishByDefault()
    {
        var storage = NewStorage();
        var service = new LocalisationService(storage);
        // The earlier stored localisation is kept so it can be restored.
        string stored = await storage.GetStoredStringSetting("Localisation", "");
        try
        {
            // With no stored row, the service falls back to en-US.
            await TestSupport.DeleteSettingRows("Localisation");
            Assert.Equal("en-US", (await service.GetStoredCultureInfo()).Name);

            await storage.StoreStringSetting("Localisation", service.AvailableLocalisations[LocalisationType.German].LocalisationIdentifier);
            // A fresh service on a fresh storage instance reads German back from the stored
            // identifier.
            Assert.Equal(LocalisationType.German, await new LocalisationService(NewStorage()).GetStoredLocalisationType());
            Assert.Equal("de-DE", (await service.GetStoredCultureInfo()).Name);
        }
        finally
        {
            await TestSupport.DeleteSettingRows("Localisation");
            if (stored != "") await storage.StoreStringSetting("Localisation", stored);
        }
    }
}
