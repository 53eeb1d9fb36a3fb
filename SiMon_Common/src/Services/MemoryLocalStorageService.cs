/*
 * Implements local storage with no backing store: every write, import and remove does nothing, and
 * every read returns either the caller's default or a fresh empty result. Because nothing is kept,
 * a value passed to StoreStringSetting or any other setter is not returned by the matching getter.
 * Each async method awaits an already completed task, so it finishes synchronously on the calling
 * thread.
 */
using SiMon_Common.Interfaces.Services;
using SiMon_Classes;
using SiMon_Common.Services.Docker;

namespace SiMon_Common.Services;

public class MemoryLocalStorageService : ILocalStorageService
{
    public async Task AssureProfileIsContainedInBag(clsUserProfile profile)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Synchronous, unlike the other members; the images and network name are ignored, and each
    /// call returns a new empty dictionary.
    /// </summary>
    public Dictionary<clsBilder, SiMon_Common.Models.LocalImageInformation> CollectLocalImageInformation(IEnumerable<clsBilder> images, string hostNetworkName)
    {
        // do nothing
        return new Dictionary<clsBilder, SiMon_Common.Models.LocalImageInformation>();
    }

    public async Task<List<clsUserProfileBag>> GetBagsForProfile(clsUserProfile profile)
    {
        // do nothing
        await Task.CompletedTask;
        // The collection expression creates a new empty list on each call, so callers can add to
        // the result without affecting later calls.
        return [];
    }

    public async Task<List<MsSqlDockerContainerStartupData>> GetMsSqlDockerContainerStartupData()
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    /// <summary>
    /// Whatever the container ID, a new default-constructed object comes back, never null.
    /// </summary>
    public async Task<MsSqlDockerContainerStartupData> GetMsSqlDockerContainerStartupData(string containerID)
    {
        // do nothing
        await Task.CompletedTask;
        return new MsSqlDockerContainerStartupData();
    }

    public async Task<List<SiMon_Common.Models.RecentDevOpsProject>> GetRecentDevOpsProjects()
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    /// <summary>
    /// The bool, int, dialog and timeout getters all echo the default passed in, so callers see
    /// their own fallback.
    /// </summary>
    public async Task<bool> GetStoredBoolSetting(string key, bool defaultValue)
    {
        // do nothing
        await Task.CompletedTask;
        return defaultValue;
    }

    public async Task<bool> GetStoredDialogConfirmationSetting(string dialogKey, bool defaultValue)
    {
        // do nothing
        await Task.CompletedTask;
        return defaultValue;
    }

    public async Task<int> GetStoredIntSetting(string key, int defaultValue)
    {
        // do nothing
        await Task.CompletedTask;
        return defaultValue;
    }

    public async Task<string> GetStoredStringSetting(string key, string defaultValue)
    {
        // do nothing
        await Task.CompletedTask;
        // Returning the given default means LocalisationService.GetStoredLocalisationHelper
        // resolves to English when paired with this storage.
        return defaultValue;
    }

    /// <summary>
    /// The theme falls back to Light when the caller omits a default.
    /// </summary>
    public async Task<CurrentAppTheme> GetStoredThemeSetting(CurrentAppTheme defaultTheme = CurrentAppTheme.Light)
    {
        // do nothing
        await Task.CompletedTask;
        return defaultTheme;
    }

    public async Task<int> GetStoredTimeoutSetting(string timeoutKey, int defaultValue)
    {
        // do nothing
        await Task.CompletedTask;
        return defaultValue;
    }

    public async Task<List<clsUserProfileBag>> GetUserProfileBags()
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    public async Task<clsUserProfileContainer> GetUserProfileContainer()
    {
        // do nothing
        await Task.CompletedTask;
        // The casts pick a constructor overload by type and pass null for the bags and both
        // profile collections; how nulls are handled is up to clsUserProfileContainer.
        return new clsUserProfileContainer((IEnumerable<clsUserProfileBag>?)null, (IEnumerable<clsUserProfile>?)null, (IEnumerable<clsUserProfile>?)null);
    }

    public async Task<List<clsUserProfile>> GetUserProfiles()
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    /// <summary>
    /// The file paths are never opened, so no profiles or passwords are read.
    /// </summary>
    public async Task<List<(clsUserProfile,string)>> GetUserProfilesAndPasswordsFromLocalFileStorage(List<string?> filepaths)
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    public async Task<List<clsUserProfile>> GetUserProfilesFromLocalFileStorage(List<string?> filepaths)
    {
        // do nothing
        await Task.CompletedTask;
        return [];
    }

    /// <summary>
    /// Imported profiles and passwords are dropped, so GetUserProfiles stays empty afterwards.
    /// </summary>
    public async Task ImportProfiles(List<clsUserProfile> profiles)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task ImportProfilesAndPasswords(List<(clsUserProfile, string)> profilesAndPasswords)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Leaves the image untouched, so it receives no binaries.
    /// </summary>
    public async Task LoadLocalImageBinaries(clsBilder image, string? filepath)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveAllStoredProfileData()
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveLocalImageForNetworkName(string hostNetworkName, clsBilder image)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Neither the network name nor the IDs to keep are read.
    /// </summary>
    public async Task RemoveLocalImagesForNetworkName(string hostNetworkName, IEnumerable<long> imageIDsToKeep)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveMsSqlDockerContainerStartupData(string containerID)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveRecentDevOpsProject(SiMon_Common.Models.RecentDevOpsProject item)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveStoredProfile(clsUserProfile profile)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// The deleteContainingProfiles flag has no effect here.
    /// </summary>
    public async Task RemoveStoredProfileBag(clsUserProfileBag bag, bool deleteContainingProfiles)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task RemoveStoredProfileFromBag(clsUserProfileBag bag, clsUserProfile profile)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreBoolSetting(string key, bool value)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreDialogConfirmationSetting(string dialogKey, bool value)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreIntSetting(string key, int value)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreLocalImageBinaries(string hostNetworkName, clsBilder image)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Stored values are discarded, so GetStoredStringSetting keeps returning whatever default the
    /// caller supplies.
    /// </summary>
    public async Task StoreStringSetting(string key, string value)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreThemeSetting(CurrentAppTheme theme)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task StoreTimeoutSetting(string timeoutKey, int timeoutValue)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Upserts change nothing, so GetMsSqlDockerContainerStartupData and GetRecentDevOpsProjects
    /// still return empty lists.
    /// </summary>
    public async Task UpdateOrInsertMsSqlDockerContainerStartupData(MsSqlDockerContainerStartupData item)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task UpdateOrInsertRecentDevOpsProject(SiMon_Common.Models.RecentDevOpsProject item)
    {
        // do nothing
        await Task.CompletedTask;
    }

    /// <summary>
    /// Profile and bag upserts are dropped as well, so GetUserProfiles and GetUserProfileBags stay
    /// empty.
    /// </summary>
    public async Task UpdateOrInsertUserProfile(clsUserProfile profile)
    {
        // do nothing
        await Task.CompletedTask;
    }

    public async Task UpdateOrInsertUserProfileBag(clsUserProfileBag profilebag)
    {
        // do nothing
        await Task.CompletedTask;
    }
}
