/*
 * Persists user profiles, profile bags, typed key-value settings, local image binaries, recent
 * DevOps projects and Docker container startup data. Most methods first await the shared
 * SQLiteLocalStorageHandler.Instance task and then call the handler or its DBConn. Profile files
 * are read as JSON lists, and only entries with both a profile and a password are kept. Imports
 * skip profiles equal to stored ones, clear their IDs, insert them, ensure each is in a bag and
 * pass any password to the credential service. Removing a profile first takes it out of every bag
 * that holds it. Setting getters fall back to the caller's default when no row exists.
 */
using Newtonsoft.Json;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Models;
using SiMon_Common.Services.Docker;
using SiMon_Common.Utility;

namespace SiMon_Common.Services;

/// <summary>
/// Local storage on the shared SQLite database of <see cref="SQLiteLocalStorageHandler.Instance"/>:
/// settings are typed key-value rows (one row per key), passwords of imported profiles go to the
/// credential service.
/// </summary>
public class DefaultLocalStorageService : ILocalStorageService
{
    /// <summary>
    /// The theme is stored as the int value of the CurrentAppTheme enum, so renumbering that enum
    /// changes how rows already stored are read.
    /// </summary>
    private const string _ThemeSettingKey = "Theme";

    /// <summary>
    /// Used only by ImportNewProfiles, to write the password of a profile that was newly inserted.
    /// </summary>
    private readonly ICredentialService _CredentialService;

    public DefaultLocalStorageService(ICredentialService credentialService)
    {
        _CredentialService = credentialService;
    }

    /// <summary>
    /// One entry of a profile file; the files hold a JSON list of them.
    /// </summary>
    private record StoredProfileEntry(clsUserProfile? Profile, string? Password);

    /// <summary>
    /// Built on the password reader, so profiles whose file entry has no password are dropped here
    /// as well.
    /// </summary>
    public async Task<List<clsUserProfile>> GetUserProfilesFromLocalFileStorage(List<string> filepaths)
    {
        var profilesAndPasswords = await GetUserProfilesAndPasswordsFromLocalFileStorage(filepaths);
        return profilesAndPasswords.Select(x => x.Profile).ToList();
    }

    /// <summary>
    /// Paths that do not exist are skipped. A file containing JSON null gives an empty list, but
    /// malformed JSON throws and ends the whole read. Profiles repeated across files are all
    /// returned.
    /// </summary>
    public async Task<List<(clsUserProfile Profile, string Password)>> GetUserProfilesAndPasswordsFromLocalFileStorage(List<string> filepaths)
    {
        var result = new List<(clsUserProfile Profile, string Password)>();
        // Files are read one after another, in the order of the list.
        foreach (string filepath in filepaths.Where(File.Exists))
        {
            string json = await File.ReadAllTextAsync(filepath);
            var entries = JsonConvert.DeserializeObject<List<StoredProfileEntry>>(json) ?? [];
            foreach (var entry in entries)
            {
                if (entry.Profile is not null && !string.IsNullOrEmpty(entry.Password))
                    result.Add((entry.Profile, entry.Password));
            }
        }
        return result;
    }

    /// <summary>
    /// Instance is itself a task, so it is awaited before the handler's own call is awaited.
    /// </summary>
    public async Task<List<clsUserProfile>> GetUserProfiles()
        => await (await SQLiteLocalStorageHandler.Instance).GetStoredProfilesAsync();

    public async Task<List<clsUserProfileBag>> GetUserProfileBags()
        => await (await SQLiteLocalStorageHandler.Instance).GetStoredProfileBagsAsync();

    public async Task<clsUserProfileContainer> GetUserProfileContainer()
        => await (await SQLiteLocalStorageHandler.Instance).GetStoredProfileContainerAsync();

    public async Task<List<clsUserProfileBag>> GetBagsForProfile(clsUserProfile profile)
        => await (await SQLiteLocalStorageHandler.Instance).GetBagsForProfile(profile);

    public async Task AssureProfileIsContainedInBag(clsUserProfile profile)
        => await (await SQLiteLocalStorageHandler.Instance).AssureProfileIsContainedInBag(profile);

    public async Task UpdateOrInsertUserProfile(clsUserProfile profile)
        => await (await SQLiteLocalStorageHandler.Instance).UpdateOrInsertProfileAsync(profile);

    /// <summary>
    /// An ID of 0 marks a bag that has not been stored yet.
    /// </summary>
    public async Task UpdateOrInsertUserProfileBag(clsUserProfileBag profilebag)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        // A new bag with the name of a stored bag updates that bag.
        if (profilebag.ID == 0)
        {
            // If several stored bags share the name, Find returns the first of them, and the
            // caller's bag object takes its ID.
            var storedBag = (await handler.GetStoredProfileBagsAsync()).Find(x => x.BagName == profilebag.BagName);
            if (storedBag is not null)
                profilebag.ID = storedBag.ID;
        }
        await handler.UpdateOrInsertProfileBagAsync(profilebag);
    }

    /// <summary>
    /// A null password means no credential is written for these profiles.
    /// </summary>
    public Task ImportProfiles(List<clsUserProfile> profiles)
        => ImportNewProfiles(profiles.Select(x => (x, (string?)null)));

    public Task ImportProfilesAndPasswords(List<(clsUserProfile Profile, string Password)> profilesAndPasswords)
        => ImportNewProfiles(profilesAndPasswords.Select(x => (x.Profile, (string?)x.Password)));

    /// <summary>
    /// The list fetched here grows with each inserted profile, so later entries of the same batch
    /// are also compared against earlier ones.
    /// </summary>
    private async Task ImportNewProfiles(IEnumerable<(clsUserProfile Profile, string? Password)> imports)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        var storedProfiles = await handler.GetStoredProfilesAsync();
        foreach (var (profile, password) in imports)
        {
            // A profile equal to a stored one is skipped: neither it nor its password is overwritten.
            if (storedProfiles.Any(x => x.Equals(profile)))
                continue;

            // An ID from another storage would update a foreign row, so the profile is inserted as new.
            profile.ID = 0;
            await handler.UpdateOrInsertProfileAsync(profile);
            await handler.AssureProfileIsContainedInBag(profile);
            storedProfiles.Add(profile);

            // Reached only after the profile row has been inserted, so skipped duplicates never
            // touch the credential store.
            if (password is not null)
                _CredentialService.WriteCredentials(profile, password);
        }
    }

    public async Task RemoveStoredProfileFromBag(clsUserProfileBag bag, clsUserProfile profile)
    {
        // Enumerating a copy lets the loop remove items from bag.Profiles. Profiles are matched by
        // ID, so every entry with that ID is removed.
        foreach (var bagProfile in bag.Profiles.Where(x => x.ID == profile.ID).ToList())
            bag.Profiles.Remove(bagProfile);

        // The bag is saved even when no profile matched.
        await (await SQLiteLocalStorageHandler.Instance).UpdateOrInsertProfileBagAsync(bag);
    }

    public async Task RemoveStoredProfile(clsUserProfile profile)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        // The profile is removed from all its bags before its own row is deleted.
        foreach (var bag in await handler.GetBagsForProfile(profile))
            await RemoveStoredProfileFromBag(bag, profile);

        await handler.RemoveProfileAsync(profile);
    }

    public async Task RemoveStoredProfileBag(clsUserProfileBag bag, bool deleteContainingProfiles)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        // Copied before the bag is removed, so the loop still has the contained profiles whatever
        // the removal does to the bag.
        var containedProfiles = bag.Profiles.ToList();
        await handler.RemoveProfileBagAsync(bag);

        foreach (var profile in containedProfiles)
        {
            // Kept profiles without another bag land in the default bag.
            if (deleteContainingProfiles)
                await RemoveStoredProfile(profile);
            else
                await handler.AssureProfileIsContainedInBag(profile);
        }
    }

    public async Task RemoveAllStoredProfileData()
        => await (await SQLiteLocalStorageHandler.Instance).RemoveAllProfileData();

    /// <summary>
    /// The timeout and dialog helpers are thin wrappers over the typed settings and use the
    /// caller's key unchanged.
    /// </summary>
    public Task<int> GetStoredTimeoutSetting(string timeoutKey, int defaultValue) => GetStoredIntSetting(timeoutKey, defaultValue);

    public Task StoreTimeoutSetting(string timeoutKey, int timeoutValue) => StoreIntSetting(timeoutKey, timeoutValue);

    /// <summary>
    /// Example: with no row the default Dark is returned; a stored 1 is cast to the enum member
    /// with value 1, even if no member has that value.
    /// </summary>
    public async Task<CurrentAppTheme> GetStoredThemeSetting(CurrentAppTheme defaultTheme = CurrentAppTheme.Dark)
        => (CurrentAppTheme)await GetStoredIntSetting(_ThemeSettingKey, (int)defaultTheme);

    public Task StoreThemeSetting(CurrentAppTheme theme) => StoreIntSetting(_ThemeSettingKey, (int)theme);

    public Task<bool> GetStoredDialogConfirmationSetting(string dialogKey, bool defaultValue) => GetStoredBoolSetting(dialogKey, defaultValue);

    public Task StoreDialogConfirmationSetting(string dialogKey, bool value) => StoreBoolSetting(dialogKey, value);

    /// <summary>
    /// The default applies only when no row exists, so a stored false is returned as false.
    /// </summary>
    public async Task<bool> GetStoredBoolSetting(string key, bool defaultValue)
    {
        var row = await (await SQLiteLocalStorageHandler.Instance).GetStoredStringBoolValueAsync(key);
        return row is null ? defaultValue : row.Value;
    }

    // The Store methods update the key's stored row, so each key keeps a single row.
    public async Task StoreBoolSetting(string key, bool value)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        // Example: the first StoreBoolSetting("X", true) creates a row with key X, and a later
        // call finds that row and only changes its Value.
        var row = await handler.GetStoredStringBoolValueAsync(key) ?? new clsStringBoolKeyVal() { Key = key };
        row.Value = value;
        await handler.UpdateOrInsertStringBoolValueAsync(row);
    }

    public async Task<int> GetStoredIntSetting(string key, int defaultValue)
    {
        var row = await (await SQLiteLocalStorageHandler.Instance).GetStoredStringIntegerValueAsync(key);
        // As with bools, the default is used only for a missing row, never for a stored 0.
        return row is null ? defaultValue : row.Value;
    }

    public async Task StoreIntSetting(string key, int value)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        var row = await handler.GetStoredStringIntegerValueAsync(key) ?? new clsStringIntegerKeyVal() { Key = key };
        row.Value = value;
        await handler.UpdateOrInsertStringIntValueAsync(row);
    }

    public async Task<string> GetStoredStringSetting(string key, string defaultValue)
    {
        var row = await (await SQLiteLocalStorageHandler.Instance).GetStoredStringStringValueAsync(key);
        // A stored empty string is returned as is, not replaced by the default.
        return row is null ? defaultValue : row.Value;
    }

    public async Task StoreStringSetting(string key, string value)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        var row = await handler.GetStoredStringStringValueAsync(key) ?? new clsStringStringKeyVal() { Key = key };
        row.Value = value;
        await handler.UpdateOrInsertStringStringValueAsync(row);
    }

    // Local images are clsBilderBinary rows of a host network, identified by the image's Orgname.
    public Dictionary<clsBilder, LocalImageInformation> CollectLocalImageInformation(IEnumerable<clsBilder> images, string hostNetworkName)
    {
        // Read on the thread pool, so a caller on the UI thread can wait for it without a deadlock.
        List<clsBilderBinary> storedImages = Task.Run(() => GetStoredImages(hostNetworkName)).GetAwaiter().GetResult();

        // Keyed by the image instance; images sharing an Orgname each get an entry for the same
        // stored row.
        var result = new Dictionary<clsBilder, LocalImageInformation>();
        foreach (clsBilder image in images)
        {
            // If several rows of the network share the Orgname, the first found is used.
            clsBilderBinary? storedImage = storedImages.Find(x => x.Orgname == image.Orgname);
            // For an image that is not stored, the ID is 0 and the binary is null.
            result[image] = new LocalImageInformation(storedImage is not null, storedImage?.ID ?? 0, storedImage?.BinaryValue);
        }
        return result;
    }

    /// <summary>
    /// Filters only by network name, so this returns every image stored for that network.
    /// </summary>
    private static async Task<List<clsBilderBinary>> GetStoredImages(string hostNetworkName)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        return await handler.DBConn.Table<clsBilderBinary>().Where(x => x.HostName == hostNetworkName).ToListAsync();
    }

    public async Task LoadLocalImageBinaries(clsBilder image, string filepath)
    {
        // Only fills the image in memory and flags it with BinaryUpdate; nothing is written to the
        // database here.
        image.Binary = await File.ReadAllBytesAsync(filepath);
        image.BinaryUpdate = true;
    }

    public async Task StoreLocalImageBinaries(string hostNetworkName, clsBilder image)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        string orgname = image.Orgname;
        int storedCount = await handler.DBConn.Table<clsBilderBinary>().Where(x => x.HostName == hostNetworkName && x.Orgname == orgname).CountAsync();
        // An existing row for this network and Orgname is kept as it is, so a changed binary under
        // the same Orgname is not stored.
        if (storedCount > 0)
            return;

        await handler.DBConn.InsertAsync(new clsBilderBinary() { HostName = hostNetworkName, Orgname = orgname, BinaryValue = image.Binary });
    }

    /// <summary>
    /// Example: with kept IDs {3, 5} and stored rows 3, 4, 5, only row 4 is deleted. An empty list
    /// deletes all of the network's images.
    /// </summary>
    public async Task RemoveLocalImagesForNetworkName(string hostNetworkName, IEnumerable<long> imageIDsToKeep)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        var idsToKeep = imageIDsToKeep.ToHashSet();
        foreach (var storedImage in await GetStoredImages(hostNetworkName))
        {
            if (!idsToKeep.Contains(storedImage.ID))
                await handler.DBConn.DeleteAsync<clsBilderBinary>(storedImage.ID);
        }
    }

    public async Task RemoveLocalImageForNetworkName(string hostNetworkName, clsBilder image)
    {
        var handler = await SQLiteLocalStorageHandler.Instance;
        string orgname = image.Orgname;
        // Deletes every row of the network with this Orgname, not just one.
        await handler.DBConn.Table<clsBilderBinary>().DeleteAsync(x => x.HostName == hostNetworkName && x.Orgname == orgname);
    }

    public async Task UpdateOrInsertRecentDevOpsProject(RecentDevOpsProject item)
        => await (await SQLiteLocalStorageHandler.Instance).UpdateOrInsertRecentDevOpsProject(item);

    public async Task<List<RecentDevOpsProject>> GetRecentDevOpsProjects()
        => await (await SQLiteLocalStorageHandler.Instance).GetRecentDevOpsProjects();

    public async Task RemoveRecentDevOpsProject(RecentDevOpsProject item)
        => await (await SQLiteLocalStorageHandler.Instance).RemoveRecentDevOpsProject(item);

    /// <summary>
    /// This overload returns the records of all containers; the one below looks up a single
    /// container by ID.
    /// </summary>
    public async Task<List<MsSqlDockerContainerStartupData>> GetMsSqlDockerContainerStartupData()
        => await (await SQLiteLocalStorageHandler.Instance).GetMsSqlDockerContainerStartupData();

    /// <summary>
    /// Returns null when no record is stored for the container.
    /// </summary>
    public async Task<MsSqlDockerContainerStartupData?> GetMsSqlDockerContainerStartupData(string containerID)
        => await (await SQLiteLocalStorageHandler.Instance).GetMsSqlDockerContainerStartupData(containerID);

    /// <summary>
    /// The handler decides whether the record is inserted or updated.
    /// </summary>
    public async Task UpdateOrInsertMsSqlDockerContainerStartupData(MsSqlDockerContainerStartupData item)
        => await (await SQLiteLocalStorageHandler.Instance).UpdateOrInsertMsSqlDockerContainerStartupData(item);

    /// <summary>
    /// Removes the stored record of the container with this ID.
    /// </summary>
    public async Task RemoveMsSqlDockerContainerStartupData(string containerID)
        => await (await SQLiteLocalStorageHandler.Instance).RemoveMsSqlDockerContainerStartupData(containerID);
}
