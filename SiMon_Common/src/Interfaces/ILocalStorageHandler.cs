using SiMon_Classes;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Threading.Tasks;
using SiMon_Common.Models;

namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Persistence layer for profiles, profile bags, typed key-value settings and recent DevOps
    /// projects.
    /// </summary>
    public interface ILocalStorageHandler
    {
        // GENERAL PROFILE STORAGE
        /// <summary>
        /// Makes sure the given profile is stored in the local storage somewhere (in any bag).
        /// If its not contained, it will store it in the default bag.
        /// </summary>
        Task AssureProfileIsContainedInBag(clsUserProfile profile);

        /// <summary>
        /// Retrieves all stored user profiles from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<clsUserProfile>> GetStoredProfilesAsync();

        /// <summary>
        /// Retrieves all stored profile bags (the order of the bags is stored, too).
        /// </summary>
        /// <returns></returns>
        Task<List<clsUserProfileBag>> GetStoredProfileBagsAsync();

        /// <summary>
        /// Retrieves the given profile bags from local storage (based on the profile name).
        /// </summary>
        /// <returns></returns>
        Task<List<clsUserProfileBag>> GetBagsForProfile(clsUserProfile profile);

        /// <summary>
        /// Retrieves the container, containing all stored profile bags and profiles.
        /// </summary>
        /// <returns></returns>
        Task<clsUserProfileContainer> GetStoredProfileContainerAsync();

        /// <summary>
        /// Stores the given UserProfile. If it already exists, it will be updated.
        /// </summary>
        Task UpdateOrInsertProfileAsync(clsUserProfile profile);

        /// <summary>
        /// Stores the given UserProfileBag. If it already exists, it will be updated.
        /// </summary>
        Task UpdateOrInsertProfileBagAsync(clsUserProfileBag profilebag);

        /// <summary>
        /// Deletes the given stored UserProfile item
        /// </summary>
        Task RemoveProfileAsync(clsUserProfile profile);

        /// <summary>
        /// Deletes the given stored UserProfileBag item
        /// </summary>
        Task RemoveProfileBagAsync(clsUserProfileBag profilebag);

        /// <summary>
        /// Deletes all stored profiles and profilebags.
        /// </summary>
        Task RemoveAllProfileData();


        // KEY VALUE PAIRS
        // Integer values
        /// <summary>
        /// Retrieves all stored key-value pairs with Integer values from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<clsStringIntegerKeyVal>> GetStoredStringIntegerValuesAsync();

        /// <summary>
        /// Retrieves a stored key-value pair with Integer value from local storage
        /// </summary>
        /// <param name="key">the key to the key-value-pair</param>
        /// <returns></returns>
        Task<clsStringIntegerKeyVal> GetStoredStringIntegerValueAsync(string key);

        /// <summary>
        /// Stores the given String-Integer-KeyValuePair. If it already exists, it is updated.
        /// </summary>
        Task UpdateOrInsertStringIntValueAsync(clsStringIntegerKeyVal keyVal);


        // String Values
        /// <summary>
        /// Retrieves all stored key-value pairs with String values from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<clsStringStringKeyVal>> GetStoredStringStringValuesAsync();

        /// <summary>
        /// Retrieves a stored key-value pair with String value from local storage
        /// </summary>
        /// <param name="key">the key to the key-value-pair</param>
        /// <returns></returns>
        Task<clsStringStringKeyVal> GetStoredStringStringValueAsync(string key);

        /// <summary>
        /// Stores the given String-String-KeyValuePair. If it already exists, it is updated.
        /// </summary>
        Task UpdateOrInsertStringStringValueAsync(clsStringStringKeyVal keyVal);


        // Bool Values
        /// <summary>
        /// Retrieves all stored key-value pairs with Bool values from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<clsStringBoolKeyVal>> GetStoredStringBoolValuesAsync();

        /// <summary>
        /// Retrieves a stored key-value pair with Bool value from local storage
        /// </summary>
        /// <param name="key">the key to the key-value-pair</param>
        /// <returns></returns>
        Task<clsStringBoolKeyVal> GetStoredStringBoolValueAsync(string key);

        /// <summary>
        /// Stores the given String-Bool-KeyValuePair. If it already exists, it is updated.
        /// </summary>
        Task UpdateOrInsertStringBoolValueAsync(clsStringBoolKeyVal keyVal);


        // Recent DevOps Projects
        /// <summary>
        /// Retrieves all stored ini-based DevOps projects from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<RecentIniDevOpsProject>> GetRecentDevOpsProjects(Expression<Func<RecentIniDevOpsProject, bool>> predicateExpression);

        /// <summary>
        /// Retrieves all stored Docker-based DevOps project from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<RecentDockerDevOpsProject>> GetRecentDevOpsProjects(Expression<Func<RecentDockerDevOpsProject, bool>> predicateExpression);

        /// <summary>
        /// Retrieves all stored DevOps projects from local storage
        /// </summary>
        /// <returns></returns>
        Task<List<RecentDevOpsProject>> GetRecentDevOpsProjects();

        /// <summary>
        /// Stores the given RecentDevOpsProject. If it already exists, it is updated.
        /// </summary>
        Task UpdateOrInsertRecentDevOpsProject(RecentDevOpsProject item);

        /// <summary>
        /// Deletes the given stored RecentDevOpsProject item.
        /// </summary>
        Task RemoveRecentDevOpsProject(RecentDevOpsProject project);
    }
}
