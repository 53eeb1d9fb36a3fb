/*
 * Stores the application's profiles, profile bags, key/value settings, recent DevOps projects and
 * MS SQL container startup data in one SQLite file, by default under the common application data
 * folder. Setup runs in a fixed order: make the directory, open the connection, create every
 * table, then make sure a bag named "Default" exists. Profiles and bags live in separate tables
 * joined by mapping rows, which are reconciled from a bag's in-memory Profiles list whenever the
 * bag is saved. Readers first attach any profile that has no mapping to the Default bag, so every
 * stored profile sits in at least one bag. Most writes log exceptions through _Logger and swallow
 * them, while several removals let them propagate.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces;
using SiMon_Common.Models;
using SiMon_Common.Services.Docker;
using SiMon_Logging;
using SQLite;
using System.Diagnostics;

namespace SiMon_Common.Utility
{
    public class SQLiteLocalStorageHandler : ILocalStorageHandler
    {
        /// <summary>
        /// Shared handler built by InitialiseDatabaseAsync with no path, so it opens the default
        /// database file and has its tables and Default bag ready before use.
        /// </summary>
        public static readonly AsyncLazy<SQLiteLocalStorageHandler> Instance = new AsyncLazy<SQLiteLocalStorageHandler>(
            async () => await InitialiseDatabaseAsync()
        );

        /// <summary>
        /// Single connection used by every query here; it is opened with Flags, so the file is
        /// created on first use.
        /// </summary>
        public SQLiteAsyncConnection DBConn { get; }
        /// <summary>
        /// Named "ConfigSQLite-" plus the first group of a new GUID, for example
        /// "ConfigSQLite-3f2a9c1b", so each handler instance gets its own log name.
        /// </summary>
        private readonly ILogger _Logger;

        public const string SiMonDirectory = "SiMon";
        public const string DefaultDatabaseFilename = "SiMonAppStorage.db3";
        public const SQLiteOpenFlags Flags =
            SQLiteOpenFlags.ReadWrite |
            // create the database if it doesn't exist
            SQLiteOpenFlags.Create |
            // enable multi-threaded database access
            SQLiteOpenFlags.SharedCache;

        /// <summary>
        /// If <paramref name="databaseFilePath"/> is <code>null</code> (which is recommended) it will point to the default location
        /// in <see cref="GetDefaultDatabasePath"/>
        /// </summary>
        /// <param name="databaseFilePath">The database path. See remarks on <see langword="null"/></param>
        /// <returns>New instance</returns>
        internal static async Task<SQLiteLocalStorageHandler> InitialiseDatabaseAsync(string? databaseFilePath = null)
        {
            // With a null path this returns at once; the default path's directory is created later
            // inside GetDefaultDatabasePath.
            TryCreateDirectory(databaseFilePath);

            var instance = new SQLiteLocalStorageHandler(databaseFilePath);
            SQLiteAsyncConnection db = instance.DBConn;
            // Tables must exist before AssureDefaultProfileBagExists queries the bag table, so
            // this order cannot be swapped.
            await CreateDatabaseTables(db);

            await instance.AssureDefaultProfileBagExists();

            return instance;
        }

        /// <summary>
        /// Private so that callers go through InitialiseDatabaseAsync and never get a handler whose
        /// tables or Default bag are missing.
        /// </summary>
        private SQLiteLocalStorageHandler(string? databasePath = null)
        {
            databasePath ??= GetDefaultDatabasePath();

            DBConn = new SQLiteAsyncConnection(databasePath, Flags);

            // A GUID string starts with eight hex digits before its first hyphen, and only that
            // group is kept for the logger name.
            var tempLoggerIdentifier = Guid.NewGuid().ToString().Split('-', StringSplitOptions.TrimEntries)[0];
            _Logger = new clsSimpleLogger("ConfigSQLite-" + tempLoggerIdentifier);
        }


        internal async Task CloseDatabaseConnection()
        {
            await DBConn.CloseAsync();
        }

        /// <summary>
        /// Combines the machine-wide application data folder, the SiMon folder and
        /// DefaultDatabaseFilename, and creates the folder so the connection can create the file
        /// inside it.
        /// </summary>
        private static string GetDefaultDatabasePath()
        {
            var appStorageDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), SiMonDirectory);
            string defaultDatabasePath = Path.Combine(appStorageDir, DefaultDatabaseFilename);

            TryCreateDirectory(defaultDatabasePath);

            return defaultDatabasePath;
        }

        /// <summary>
        /// Creates the parent folder of a file path; Directory.CreateDirectory does nothing if the
        /// folder exists, and any failure only goes to Trace, so the later open reports the real
        /// error.
        /// </summary>
        private static void TryCreateDirectory(string? databaseFilePath)
        {
            if(string.IsNullOrWhiteSpace(databaseFilePath)) { return; }
            try
            {
                string? databaseDirPath = Path.GetDirectoryName(databaseFilePath);

                // GetDirectoryName returns null for a root path, which has no folder to create.
                if(databaseDirPath is null) { return; }

                Directory.CreateDirectory(databaseDirPath);

            }
            catch(Exception e)
            {
                Trace.TraceError(e.ToString());
            }
        }

        /// <summary>
        /// CreateTableAsync creates each table from its mapped type if it is missing, so calling
        /// this on every start keeps existing data.
        /// </summary>
        private static async Task CreateDatabaseTables(SQLiteAsyncConnection database)
        {
            await database.CreateTableAsync<clsUserProfileBag>();
            await database.CreateTableAsync<clsUserProfile>();
            await database.CreateTableAsync<clsUserProfileBagMapping>();
            await database.CreateTableAsync<clsStringIntegerKeyVal>();
            await database.CreateTableAsync<clsStringStringKeyVal>();
            await database.CreateTableAsync<clsStringBoolKeyVal>();
            await database.CreateTableAsync<clsBilderBinary>();
            await database.CreateTableAsync<HostStartupSettings>();
            await database.CreateTableAsync<RecentIniDevOpsProject>();
            await database.CreateTableAsync<RecentDockerDevOpsProject>();
            await database.CreateTableAsync<MsSqlDockerContainerStartupData>();
        }

        /// <summary>
        /// Returns the Default bag with its Profiles filled from the mapping table; later saves of
        /// that bag rely on the list being complete, because mappings absent from it are deleted.
        /// </summary>
        private async Task<clsUserProfileBag?> AssureDefaultProfileBagExists()
        {
            // Null only if the Default bag could neither be read nor saved, since saving errors
            // are logged and swallowed.
            clsUserProfileBag? defaultProfileBag = await GetOrCreateDefaultProfileBag();
            await SetMappedProfilesForProfileBag(defaultProfileBag);
            return defaultProfileBag;
        }

        private async Task<clsUserProfileBag?> GetOrCreateDefaultProfileBag()
        {
            const string defaultProfileBagName = "Default";

            clsUserProfileBag? defaultProfileBag = await GetDefaultProfileBagFromDB();

            if (defaultProfileBag is null)
            {
                defaultProfileBag = new clsUserProfileBag() { BagName = defaultProfileBagName };
                await UpdateOrInsertProfileBagAsync(defaultProfileBag);
            }

            // Re-reads the row rather than returning the new object, so the result is the stored
            // bag whether it was just inserted or already existed.
            return await GetDefaultProfileBagFromDB();
        }

        private async Task<clsUserProfileBag?> GetDefaultProfileBagFromDB()
        {
            const string defaultProfileBagName = "Default";
            // Matches by name, so the first bag named "Default" is used if more than one exists.
            return await DBConn.Table<clsUserProfileBag>().FirstOrDefaultAsync(x => x.BagName == defaultProfileBagName);
        }

        /// <summary>
        /// Only a profile with no mapping row is touched; it is added to the Default bag and the
        /// bag is saved, which upserts the profile and inserts the missing mapping.
        /// </summary>
        public async Task AssureProfileIsContainedInBag(clsUserProfile profile)
        {
            var bagsForProfile = await GetBagsForProfile(profile);
            if (bagsForProfile.Count == 0)
            {
                // The bag is reloaded on every call, so profiles attached by earlier calls are
                // already in its list and are not treated as removed when the bag is saved again.
                clsUserProfileBag? defaultBag = await AssureDefaultProfileBagExists();

                defaultBag!.Profiles.Add(profile);
                await UpdateOrInsertProfileBagAsync(defaultBag);
            }
        }

        /// <summary>
        /// Runs AssureProfileIsContainedInBag for each stored profile; with 10 profiles of which 3
        /// are unmapped, the Default bag is saved 3 times, once per unmapped profile.
        /// </summary>
        public async Task AssureAllProfilesAreContainedInBag()
        {
            await AssureDefaultProfileBagExists();

            var allProfiles = await GetStoredProfilesAsync();
            foreach (var profile in allProfiles)
            {
                await AssureProfileIsContainedInBag(profile);
            }
        }

        /// <summary>
        /// Bags are returned with their Profiles filled from the mapping table, after unmapped
        /// profiles have been attached to Default.
        /// </summary>
        public async Task<List<clsUserProfileBag>> GetStoredProfileBagsAsync()
        {
            await AssureAllProfilesAreContainedInBag();
            return await GetProfileBagsAndResolveMappedProfiles();
        }

        /// <summary>
        /// Builds a container from three views of the same data: all bags, the distinct profiles
        /// across bags, and stored profiles found in no bag.
        /// </summary>
        public async Task<clsUserProfileContainer> GetStoredProfileContainerAsync()
        {
            await AssureAllProfilesAreContainedInBag();

            Dictionary<int, clsUserProfile> uniqueProfiles = new Dictionary<int, clsUserProfile>();
            List<clsUserProfileBag> profileBags = await GetProfileBagsAndResolveMappedProfiles();
            List<clsUserProfile> allProfiles = await GetStoredProfilesAsync();

            foreach (var profileBag in profileBags)
            {
                foreach (clsUserProfile profile in profileBag.Profiles)
                {
                    // Keys by profile ID and keeps the first copy met, so a profile shared by
                    // several bags appears once.
                    if (!uniqueProfiles.ContainsKey(profile.ID))
                    {
                        uniqueProfiles.Add(profile.ID, profile);
                    }
                }
            }

            // This Select is lazy and reads uniqueProfiles when the container enumerates it.
            IEnumerable<clsUserProfile>containerProfiles = uniqueProfiles.Select(x => x.Value);

            List<clsUserProfile> profilesWithoutBag = new List<clsUserProfile>();
            // Example: bags A with profiles 1 and 2 and B with 2 and 3, and stored profiles 1 to
            // 4, give container profiles 1, 2, 3 and profile 4 without a bag.
            foreach(clsUserProfile profile in allProfiles)
            {
                if (uniqueProfiles.ContainsKey(profile.ID))
                {
                    continue;
                }

                profilesWithoutBag.Add(profile);
            }

            return new clsUserProfileContainer(profileBags, containerProfiles, profilesWithoutBag);
        }

        /// <summary>
        /// Loads all profiles once and passes the list to every bag, so each bag only needs its own
        /// mapping query.
        /// </summary>
        private async Task<List<clsUserProfileBag>> GetProfileBagsAndResolveMappedProfiles()
        {
            List<clsUserProfileBag>? profileBags = await DBConn.Table<clsUserProfileBag>().ToListAsync();
            List<clsUserProfile>? allProfiles = await GetStoredProfilesAsync();

            foreach (clsUserProfileBag profileBag in profileBags)
            {
                await SetMappedProfilesForProfileBag(profileBag, allProfiles);
            }

            return profileBags;
        }

        /// <summary>
        /// Appends to the bag's existing Profiles without clearing them, so it should run once on
        /// each freshly loaded bag object.
        /// </summary>
        private async Task<List<clsUserProfile>> SetMappedProfilesForProfileBag(clsUserProfileBag profileBag, List<clsUserProfile>? allProfiles = null)
        {
            allProfiles ??= await GetStoredProfilesAsync();

            List<clsUserProfile> profiles = await GetMappedUserProfiles(profileBag, allProfiles);

            foreach (clsUserProfile profile in profiles)
            {
                profileBag.Profiles.Add(profile);
            }

            return profiles;
        }

        /// <summary>
        /// Mappings whose profile ID is not in the profile list, such as one left by
        /// RemoveProfileAsync, are skipped, and results follow the order of the mapping rows.
        /// </summary>
        private async Task<List<clsUserProfile>> GetMappedUserProfiles(clsUserProfileBag profileBag, List<clsUserProfile>? allProfiles = null)
        {
            List<clsUserProfileBagMapping> groupMappings = await DBConn.Table<clsUserProfileBagMapping>().Where(mapping => profileBag.ID == mapping.BagID).ToListAsync();

            allProfiles ??= await GetStoredProfilesAsync();
            var profileDictionary = allProfiles.ToDictionary(x => x.ID, x => x);

            List<clsUserProfile> resultProfiles = new List<clsUserProfile>();
            foreach (int profileID in groupMappings.Select(x => x.ProfileID))
            {
                if(profileDictionary.TryGetValue(profileID, out clsUserProfile? profile))
                {
                    resultProfiles.Add(profile);
                }
            }

            return resultProfiles;
        }

        /// <summary>
        /// Reads this profile's mappings, then loads and resolves every bag and keeps those whose
        /// ID appears in the mappings; an empty list means the profile is in no bag.
        /// </summary>
        public async Task<List<clsUserProfileBag>> GetBagsForProfile(clsUserProfile profile)
        {
            List<clsUserProfileBagMapping> groupMappings = await DBConn.Table<clsUserProfileBagMapping>().Where(mapping => profile.ID == mapping.ProfileID).ToListAsync();
            IEnumerable<int> profileBagIDs = groupMappings.Select(x => x.BagID);

            var allProfileBags = await GetProfileBagsAndResolveMappedProfiles();

            return allProfileBags.Where(x => profileBagIDs.Contains(x.ID)).ToList();
        }

        public Task<List<clsUserProfile>> GetStoredProfilesAsync()
        {
            return DBConn.Table<clsUserProfile>().ToListAsync();
        }

        /// <summary>
        /// Makes the mapping table match the bag's Profiles list by inserting mappings for new IDs
        /// and deleting those for IDs no longer listed.
        /// </summary>
        private async Task UpdateUserGroupMappings(clsUserProfileBag profilebag)
        {
            var profiles = profilebag.Profiles;
            var bagMappings = await DBConn.Table<clsUserProfileBagMapping>().Where(mapping => profilebag.ID == mapping.BagID).ToListAsync();

            // An empty Profiles list deletes every mapping for the bag, leaving its former
            // profiles without a bag.
            if (profiles.Count == 0)
            {
                await RemoveUserGroupMappings(bagMappings);
                return;
            }

            IEnumerable<int> existingProfileIDs = bagMappings.Select(x => x.ProfileID);
            IEnumerable<int> currentProfileIDs = profiles.Select(x => x.ID);

            // Example: stored mappings for profiles 1 and 2 and a list holding 2 and 3 give added
            // {3} and removed {1}. Except also drops duplicate IDs, so a profile listed twice gets
            // one mapping.
            IEnumerable<int> addedProfileIDs = currentProfileIDs.Except(existingProfileIDs);
            IEnumerable<int> removedProfileIDs = existingProfileIDs.Except(currentProfileIDs);

            foreach (var addedProfileID in addedProfileIDs)
            {
                clsUserProfileBagMapping newMapping = new clsUserProfileBagMapping()
                {
                    ProfileID = addedProfileID,
                    BagID = profilebag.ID
                };

                await UpdateOrInsertProfileBagMappingsAsync(newMapping);
            }

            foreach (var removedProfileID in removedProfileIDs)
            {
                // The lookup uses the mappings read before the inserts above, so it only finds
                // rows that existed on entry.
                var removedMapping = bagMappings.Find(x => x.ProfileID == removedProfileID && x.BagID == profilebag.ID);

                if (removedMapping is null)
                {
                    continue;
                }

                // Each delete has its own try, so one failure is logged and the other removals
                // still run.
                try
                {
                    await DBConn.DeleteAsync<clsUserProfileBagMapping>(removedMapping.ID);
                }
                catch (Exception e)
                {
                    _Logger.LogError(e);
                }
            }
        }

        /// <summary>
        /// One try wraps the whole loop, so the first failed delete stops the remaining ones.
        /// </summary>
        private async Task RemoveUserGroupMappings(List<clsUserProfileBagMapping> mappings)
        {
            try
            {
                foreach (var mapping in mappings)
                {
                    await DBConn.DeleteAsync<clsUserProfileBagMapping>(mapping.ID);
                }
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Deletes the bag's mappings before the bag, then recreates Default if it was the removed
        /// bag. The bag's profiles stay stored and are attached to Default by the next read that
        /// runs AssureAllProfilesAreContainedInBag.
        /// </summary>
        public async Task RemoveProfileBagAsync(clsUserProfileBag profilebag)
        {
            try
            {
                await DBConn.Table<clsUserProfileBagMapping>().DeleteAsync(x => x.BagID == profilebag.ID);
                await DBConn.DeleteAsync(profilebag);
                await AssureDefaultProfileBagExists();
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        public async Task RemoveProfileAsync(clsUserProfile profile)
        {
            // ID 0 marks a profile that was never stored, so there is no row to delete.
            if (profile.ID == 0)
            {
                return;
            }

            try
            {
                // Only the profile row is deleted; its mapping rows remain and are skipped by
                // GetMappedUserProfiles because the profile ID is no longer found.
                await DBConn.DeleteAsync<clsUserProfile>(profile.ID);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Clears mappings, profiles and bags in that order and then recreates an empty Default
        /// bag. There is no try here, so a failure propagates and can leave the tables partly
        /// cleared.
        /// </summary>
        public async Task RemoveAllProfileData()
        {
            await DBConn.DeleteAllAsync<clsUserProfileBagMapping>();
            await DBConn.DeleteAllAsync<clsUserProfile>();
            await DBConn.DeleteAllAsync<clsUserProfileBag>();

            await AssureDefaultProfileBagExists();
        }

        public Task<List<clsStringIntegerKeyVal>> GetStoredStringIntegerValuesAsync()
        {
            return DBConn.Table<clsStringIntegerKeyVal>().ToListAsync();
        }

        public Task<clsStringIntegerKeyVal?> GetStoredStringIntegerValueAsync(string key)
        {
            // Returns null when no row has the key, and the first match if several share it; the
            // same holds for the string and bool lookups below.
            return DBConn.Table<clsStringIntegerKeyVal>().FirstOrDefaultAsync(x => x.Key == key);
        }

        public Task<List<clsStringStringKeyVal>> GetStoredStringStringValuesAsync()
        {
            return DBConn.Table<clsStringStringKeyVal>().ToListAsync();
        }

        public Task<clsStringStringKeyVal?> GetStoredStringStringValueAsync(string key)
        {
            return DBConn.Table<clsStringStringKeyVal>().FirstOrDefaultAsync(x => x.Key == key);
        }

        public Task<List<clsStringBoolKeyVal>> GetStoredStringBoolValuesAsync()
        {
            return DBConn.Table<clsStringBoolKeyVal>().ToListAsync();
        }

        public Task<clsStringBoolKeyVal?> GetStoredStringBoolValueAsync(string key)
        {
            return DBConn.Table<clsStringBoolKeyVal>().FirstOrDefaultAsync(x => x.Key == key);
        }

        /// <summary>
        /// ID 0 means the row has not been stored yet, so it is inserted, otherwise the row with
        /// that ID is updated; the other upsert methods here follow the same rule.
        /// </summary>
        private async Task UpdateOrInsertProfileBagMappingsAsync(clsUserProfileBagMapping mapping)
        {
            try
            {
                if (mapping.ID != 0)
                {
                    await DBConn.UpdateAsync(mapping);
                }
                else
                {
                    await DBConn.InsertAsync(mapping);
                }
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Saves the bag row first, then each profile in its list, then reconciles the mappings, so
        /// the bag and its profiles are written before mappings refer to their IDs.
        /// </summary>
        public async Task UpdateOrInsertProfileBagAsync(clsUserProfileBag profilebag)
        {
            try
            {
                // Display-only bags are never written, and their profiles and mappings are not
                // saved either.
                if (profilebag.IsDisplayBagOnly)
                {
                    return;
                }

                if (profilebag.ID != 0)
                {
                    await DBConn.UpdateAsync(profilebag);
                }
                else
                {
                    await DBConn.InsertAsync(profilebag);
                }


                foreach(clsUserProfile profile in profilebag.Profiles)
                {
                    await UpdateOrInsertProfileAsync(profile);
                }

                // Any exception from the bag, profile or mapping steps lands in the single catch
                // below, so callers cannot tell whether the save completed.
                await UpdateUserGroupMappings(profilebag);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Unlike the bag save, this writes only the profile row and leaves mappings unchanged.
        /// </summary>
        public async Task UpdateOrInsertProfileAsync(clsUserProfile profile)
        {
            try
            {
                if(profile.ID != 0)
                {
                    await DBConn.UpdateAsync(profile);
                    return;
                }

                await DBConn.InsertAsync(profile);
            }
            catch(Exception e)
            {
                _Logger.LogError(e);
            }
        }

        public async Task UpdateOrInsertStringIntValueAsync(clsStringIntegerKeyVal keyVal)
        {
            try
            {
                if (keyVal.ID != 0)
                {
                    await DBConn.UpdateAsync(keyVal);
                    return;
                }

                await DBConn.InsertAsync(keyVal);
            }
            catch(Exception e)
            {
                _Logger.LogError(e);
            }
        }

        public async Task UpdateOrInsertStringStringValueAsync(clsStringStringKeyVal keyVal)
        {
            try
            {
                if (keyVal.ID != 0)
                {
                    await DBConn.UpdateAsync(keyVal);
                    return;
                }

                await DBConn.InsertAsync(keyVal);
            }
            catch(Exception e)
            {
                _Logger.LogError(e);
            }
        }

        public async Task UpdateOrInsertStringBoolValueAsync(clsStringBoolKeyVal keyVal)
        {
            try
            {
                if (keyVal.ID != 0)
                {
                    await DBConn.UpdateAsync(keyVal);
                    return;
                }

                await DBConn.InsertAsync(keyVal);
            }
            catch(Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Returns ini projects followed by docker projects in one list, each with its
        /// StartupSettings loaded.
        /// </summary>
        public async Task<List<RecentDevOpsProject>> GetRecentDevOpsProjects()
        {
            var iniProjects = await DBConn.Table<RecentIniDevOpsProject>().ToListAsync();
            var dockerProjects = await DBConn.Table<RecentDockerDevOpsProject>().ToListAsync();

            var allProjects = new List<RecentDevOpsProject>();
            allProjects.AddRange(iniProjects);
            allProjects.AddRange(dockerProjects);

            await InitialiseProjects(allProjects);
            return allProjects;
        }

        /// <summary>
        /// The predicate is passed as an expression to the table query, so it must be one the
        /// SQLite query builder can translate.
        /// </summary>
        public async Task<List<RecentIniDevOpsProject>> GetRecentDevOpsProjects(System.Linq.Expressions.Expression<Func<RecentIniDevOpsProject, bool>> predicateExpression)
        {
            var projects = await DBConn.Table<RecentIniDevOpsProject>().Where(predicateExpression).ToListAsync();
            await InitialiseProjects(projects);

            return projects;
        }

        public async Task<List<RecentDockerDevOpsProject>> GetRecentDevOpsProjects(System.Linq.Expressions.Expression<Func<RecentDockerDevOpsProject, bool>> predicateExpression)
        {
            var projects = await DBConn.Table<RecentDockerDevOpsProject>().Where(predicateExpression).ToListAsync();
            await InitialiseProjects(projects);

            return projects;
        }

        private async Task InitialiseProjects(IEnumerable<RecentDevOpsProject> projects)
        {
            foreach (RecentDevOpsProject project in projects)
            {
                await InitialiseProject(project);
            }
        }

        /// <summary>
        /// Looks up the settings row by StartupSettingsID; when none matches, StartupSettings is
        /// set to null. This runs one query per project.
        /// </summary>
        private async Task InitialiseProject(RecentDevOpsProject project)
        {
            project.StartupSettings = await GetStartupSettings(project.StartupSettingsID);
        }

        private async Task<HostStartupSettings?> GetStartupSettings(int id)
        {
            return await DBConn.Table<HostStartupSettings>().FirstOrDefaultAsync(x => x.ID == id);
        }

        /// <summary>
        /// Dispatches on the runtime type; because each case variable has the derived static type,
        /// the call picks the matching overload instead of recursing, and any other subtype is
        /// ignored.
        /// </summary>
        public async Task UpdateOrInsertRecentDevOpsProject(RecentDevOpsProject item)
        {
            switch (item)
            {
                case RecentIniDevOpsProject iniProject:
                    await UpdateOrInsertRecentDevOpsProject(iniProject);
                    break;

                case RecentDockerDevOpsProject dockerProject:
                    await UpdateOrInsertRecentDevOpsProject(dockerProject);
                    break;
            }
        }

        public async Task UpdateOrInsertRecentDevOpsProject(RecentIniDevOpsProject item)
        {
            try
            {
                // Settings are saved before the project so their ID can be copied into
                // StartupSettingsID and stored with the project row.
                var startupSettings = item.StartupSettings;
                if (startupSettings is not null)
                {
                    await UpdateOrInsertHostStartupSettings(startupSettings);
                    item.StartupSettingsID = startupSettings.ID;
                }

                if (item.ID != 0)
                {
                    await DBConn.UpdateAsync(item);
                    return;
                }

                await DBConn.InsertAsync(item);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        public async Task UpdateOrInsertRecentDevOpsProject(RecentDockerDevOpsProject item)
        {
            try
            {
                // Same order as the ini overload: save the settings, copy their ID onto the
                // project, then write the project row.
                var startupSettings = item.StartupSettings;
                if (startupSettings is not null)
                {
                    await UpdateOrInsertHostStartupSettings(startupSettings);
                    item.StartupSettingsID = startupSettings.ID;
                }

                if (item.ID != 0)
                {
                    await DBConn.UpdateAsync(item);
                    return;
                }

                await DBConn.InsertAsync(item);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        private async Task UpdateOrInsertHostStartupSettings(HostStartupSettings item)
        {
            try
            {
                if (item.ID != 0)
                {
                    await DBConn.UpdateAsync(item);
                    return;
                }

                await DBConn.InsertAsync(item);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Dispatches to the typed overload the same way as UpdateOrInsertRecentDevOpsProject, and
        /// does nothing for any other subtype.
        /// </summary>
        public async Task RemoveRecentDevOpsProject(RecentDevOpsProject project)
        {
            switch (project)
            {
                case RecentIniDevOpsProject iniProject:
                    await RemoveRecentDevOpsProject(iniProject);
                    break;

                case RecentDockerDevOpsProject dockerProject:
                    await RemoveRecentDevOpsProject(dockerProject);
                    break;
            }
        }

        /// <summary>
        /// Deletes the attached settings first and then the project row by ID. There is no try
        /// here, so exceptions reach the caller.
        /// </summary>
        public async Task RemoveRecentDevOpsProject(RecentIniDevOpsProject project)
        {
            var settings = project.StartupSettings;
            if (settings is not null)
            {
                await RemoveHostStartupSettings(settings);
            }

            // An ID of 0 matches no stored row, so an unsaved project only has its settings
            // removed.
            await DBConn.Table<RecentIniDevOpsProject>().DeleteAsync(x => x.ID == project.ID);
        }

        public async Task RemoveRecentDevOpsProject(RecentDockerDevOpsProject project)
        {
            var settings = project.StartupSettings;
            if (settings is not null)
            {
                await RemoveHostStartupSettings(settings);
            }

            await DBConn.Table<RecentDockerDevOpsProject>().DeleteAsync(x => x.ID == project.ID);
        }

        /// <summary>
        /// Deletes by settings ID, so a settings object that was never saved (ID 0) removes
        /// nothing.
        /// </summary>
        private async Task RemoveHostStartupSettings(HostStartupSettings settings)
        {
            await DBConn.Table<HostStartupSettings>().DeleteAsync(x => x.ID == settings.ID);
        }

        public async Task<List<MsSqlDockerContainerStartupData>> GetMsSqlDockerContainerStartupData()
        {
            return await DBConn.Table<MsSqlDockerContainerStartupData>().ToListAsync();
        }

        public async Task<MsSqlDockerContainerStartupData?> GetMsSqlDockerContainerStartupData(string containerID)
        {
            // Returns the first row for the container ID, or null when none is stored.
            return await DBConn.Table<MsSqlDockerContainerStartupData>().FirstOrDefaultAsync(x => x.ContainerID == containerID);
        }

        public async Task UpdateOrInsertMsSqlDockerContainerStartupData(MsSqlDockerContainerStartupData item)
        {
            try
            {
                if (item.ID != 0)
                {
                    await DBConn.UpdateAsync(item);
                    return;
                }

                await DBConn.InsertAsync(item);
            }
            catch (Exception e)
            {
                _Logger.LogError(e);
            }
        }

        /// <summary>
        /// Deletes every row with this container ID and lets exceptions reach the caller.
        /// </summary>
        public async Task RemoveMsSqlDockerContainerStartupData(string containerID)
        {
            await DBConn.Table<MsSqlDockerContainerStartupData>().DeleteAsync(x => x.ContainerID == containerID);
        }
    }
}
