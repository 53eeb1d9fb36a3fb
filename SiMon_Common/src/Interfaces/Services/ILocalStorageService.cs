using System.Collections.Generic;
using System.Threading.Tasks;
using SiMon_Classes;
using SiMon_Common.Models;
using SiMon_Common.Services.Docker;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// High-level local storage for profiles, settings, cached images, DevOps projects and SQL Server
/// container records.
/// </summary>
public interface ILocalStorageService
{
    /// <summary>
    /// Retrieves all user profiles stored in the given files.
    /// User profiles without passwords are ignored.
    /// </summary>
    /// <param name="filepaths"></param>
    /// <returns></returns>
    Task<List<clsUserProfile>> GetUserProfilesFromLocalFileStorage(List<string> filepaths);

    /// <summary>
    /// Retrieves all user profiles stored in the given files.
    /// User profiles without passwords are ignored.
    /// </summary>
    /// <param name="filepaths"></param>
    /// <returns></returns>
    Task<List<(clsUserProfile Profile, string Password)>> GetUserProfilesAndPasswordsFromLocalFileStorage(List<string> filepaths);

    /// <summary>
    /// Retrieves all user profiles.
    /// </summary>
    Task<List<clsUserProfile>> GetUserProfiles();

    /// <summary>
    /// Retrieves all user profile bags (including order information).
    /// </summary>
    Task<List<clsUserProfileBag>> GetUserProfileBags();

    /// <summary>
    /// Retrieves the users profile container (including profile, bags, order information).
    /// </summary>
    Task<clsUserProfileContainer> GetUserProfileContainer();

    /// <summary>
    /// Returns the profile bags the given profile is stored in (by the profile name).
    /// </summary>
    Task<List<clsUserProfileBag>> GetBagsForProfile(clsUserProfile profile);

    /// <summary>
    /// Makes sure the given profile is stored in the local storage somewhere (in any bag).
    /// If its not contained, it will store it in the default bag.
    /// </summary>
    Task AssureProfileIsContainedInBag(clsUserProfile profile);

    /// <summary>
    /// Updates or inserts the given user profile into local storage.
    /// </summary>
    Task UpdateOrInsertUserProfile(clsUserProfile profile);

    /// <summary>
    /// Updates or inserts the given user profile bag into local storage, based on the bag name.
    /// </summary>
    Task UpdateOrInsertUserProfileBag(clsUserProfileBag profilebag);

    /// <summary>
    /// Imports and stores the given profiles in it's databases. Does not overwrite existing.
    /// </summary>
    /// <param name="profiles"></param>
    Task ImportProfiles(List<clsUserProfile> profiles);

    /// <summary>
    /// Imports and stores the given profiles an their passwords in it's databases. 
    /// Writes passwords in credential services.
    /// Does not overwrite already existing profiles.
    /// </summary>
    /// <param name="profiles"></param>
    Task ImportProfilesAndPasswords(List<(clsUserProfile Profile, string Password)> profilesAndPasswords);

    /// <summary>
    /// Removes the given profile from the profile bag. Does not delete the profile itself as it might be contained by multiple bags.
    /// </summary>
    Task RemoveStoredProfileFromBag(clsUserProfileBag bag, clsUserProfile profile);

    /// <summary>
    /// Removes the profile from the user profiles. 
    /// Also removes the profile from all existing profile bags.
    /// </summary>
    Task RemoveStoredProfile(clsUserProfile profile);

    /// <summary>
    /// Removes the profile bag from the user profile bags.
    /// Either also the removes the containing profiles or moves them to the default profile bag.
    /// </summary>
    /// <param name="bag"></param>
    /// <param name="deleteContainingProfiles"></param>
    Task RemoveStoredProfileBag(clsUserProfileBag bag, bool deleteContainingProfiles);


    /// <summary>
    /// Removes all stored profiles and profile bags. Removes them by deleting their files.
    /// </summary>
    Task RemoveAllStoredProfileData();

    /// <summary>
    /// Gets the user settings regarding timeouts. Returns default value if key is not found.
    /// </summary>
    /// <param name="timeoutKey">The key under which to store the timeout value</param>
    /// <param name="defaultValue">The default value to be returned</param>
    Task<int> GetStoredTimeoutSetting(string timeoutKey, int defaultValue);

    /// <summary>
    /// Stores the timeout setting.
    /// </summary>
    /// <param name="timeoutKey">The key under which the settings value will be accessible.</param>
    /// <param name="timeoutValue">The timeout value that is to be stored.</param>
    Task StoreTimeoutSetting(string timeoutKey, int timeoutValue);

    /// <summary>
    /// Retrieves the current Theme because it might be persistent.
    /// </summary>
    Task<CurrentAppTheme> GetStoredThemeSetting(CurrentAppTheme defaultTheme = CurrentAppTheme.Dark);

    /// <summary>
    /// Stores the current theme setting.
    /// </summary>
    Task StoreThemeSetting(CurrentAppTheme theme);

    /// <summary>
    /// Gets the app specific setting as to whether a countdown for dialog confirmations should be shown. Returns default value if key is not found.
    /// </summary>
    /// <param name="dialogKey">The key under which to store the dialog value</param>
    /// <param name="defaultValue">The default value to be returned</param>
    Task<bool> GetStoredDialogConfirmationSetting(string dialogKey, bool defaultValue);

    /// <summary>
    /// Stores the app specific setting as to whether a countdown for dialog confirmations should be shown.
    /// </summary>
    /// <param name="dialogKey">The key under which the settings value will be accessible.</param>
    /// <param name="value">The dialog value that is to be stored.</param>
    Task StoreDialogConfirmationSetting(string dialogKey, bool value);

    /// <summary>
    /// Gets the app specific setting for the given key. Returns default value if key is not found.
    /// </summary>
    /// <param name="key">The key under which to store the value</param>
    /// <param name="defaultValue">The default value to be returned</param>
    Task<bool> GetStoredBoolSetting(string key, bool defaultValue);

    /// <summary>
    /// Stores the app specific bool setting for the given key.
    /// </summary>
    /// <param name="key">The key under which the settings value will be accessible.</param>
    /// <param name="value">The dialog value that is to be stored.</param>
    Task StoreBoolSetting(string key, bool value);

    /// <summary>
    /// Gets the app specific setting for the given key. Returns default value if key is not found.
    /// </summary>
    /// <param name="key">The key under which to store the value</param>
    /// <param name="defaultValue">The default value to be returned</param>
    Task<int> GetStoredIntSetting(string key, int defaultValue);

    /// <summary>
    /// Stores the app specific int setting for the given key.
    /// </summary>
    /// <param name="key">The key under which the settings value will be accessible.</param>
    /// <param name="value">The dialog value that is to be stored.</param>
    Task StoreIntSetting(string key, int value);

    /// <summary>
    /// Gets the app specific setting for the given key. Returns default value if key is not found.
    /// </summary>
    /// <param name="key">The key under which to store the value</param>
    /// <param name="defaultValue">The default value to be returned</param>
    Task<string> GetStoredStringSetting(string key, string defaultValue);

    /// <summary>
    /// Stores the app specific string setting for the given key.
    /// </summary>
    /// <param name="key">The key under which the settings value will be accessible.</param>
    /// <param name="value">The dialog value that is to be stored.</param>
    Task StoreStringSetting(string key, string value);

    /// <summary>
    /// Collects information on all local images. Returns a dictionary with the provided images as keys and the image information as values.
    /// </summary>
    /// <param name="images"></param>
    /// <param name="hostNetworkName"></param>
    Dictionary<clsBilder, LocalImageInformation> CollectLocalImageInformation(IEnumerable<clsBilder> images, string hostNetworkName);

    /// <summary>
    /// Loads the binary data from the device into the image in the string representation.
    /// </summary>
    /// <param name="image"></param>
    /// <param name="filepath"></param>
    Task LoadLocalImageBinaries(clsBilder image, string filepath);

    /// <summary>
    /// Stores the image binaries and string representation into the local storage, if not already stored.
    /// </summary>
    /// <param name="hostNetworkName"></param>
    /// <param name="image"></param>
    /// <returns></returns>
    Task StoreLocalImageBinaries(string hostNetworkName, clsBilder image);

    /// <summary>
    /// Removes all local images except the ones provided (by their ids).
    /// </summary>
    /// <param name="hostNetworkName"></param>
    /// <param name="imageIDsToKeep"></param>
    Task RemoveLocalImagesForNetworkName(string hostNetworkName, IEnumerable<long> imageIDsToKeep);

    /// <summary>
    /// Removes the given loclal image from local storage, if existing.
    /// </summary>
    /// <param name="hostNetworkName"></param>
    /// <param name="image"></param>
    Task RemoveLocalImageForNetworkName(string hostNetworkName, clsBilder image);

    /// <summary>
    /// Updates/inserts the recent DevOps Project into the database.
    /// </summary>
    /// <param name="item"></param>
    /// <returns></returns>
    Task UpdateOrInsertRecentDevOpsProject(RecentDevOpsProject item);

    /// <summary>
    /// Retrieves all recent DevOps Projects from database.
    /// </summary>
    /// <returns></returns>
    Task<List<RecentDevOpsProject>> GetRecentDevOpsProjects();

    /// <summary>
    /// Removes the given recent DevOps Projects from database.
    /// </summary>
    Task RemoveRecentDevOpsProject(RecentDevOpsProject item);

    /// <summary>
    /// Gets the record for the connection to the mssql database docker container.
    /// </summary>
    /// <returns></returns>
    Task<List<MsSqlDockerContainerStartupData>> GetMsSqlDockerContainerStartupData();

    /// <summary>
    /// Gets the record for the connection to the mssql database docker container.
    /// </summary>
    /// <returns></returns>
    Task<MsSqlDockerContainerStartupData> GetMsSqlDockerContainerStartupData(string containerID);

    /// <summary>
    /// Stores/updates the record for the connection to the mssql database docker container.
    /// </summary>
    /// <param name="item"></param>
    /// <returns></returns>
    Task UpdateOrInsertMsSqlDockerContainerStartupData(MsSqlDockerContainerStartupData item);

    /// <summary>
    /// Removes the record for the connection to the mssql database docker container, if existing.
    /// </summary>
    /// <param name="containerID"></param>
    /// <returns></returns>
    Task RemoveMsSqlDockerContainerStartupData(string containerID);
}
