/*
 * Logs in to a host with a stored user profile. The profile is either passed in directly or
 * resolved from a startup profile string. A password comes from stored credentials or from a
 * dialog, and the host login service then makes the attempt with a timeout read from local
 * storage. Failures are reported to the user through dialog notifications and returned as a
 * ProfileLoginResults whose result carries the failure reason. A password typed into the dialog is
 * stored only after a successful login, and only if the user asked for it to be remembered.
 */
using System;
using System.Threading.Tasks;
using SiMon_Common.Interfaces.Services;
using SiMon_Classes;
using GalreRio;
using SiMon_Common.Models;
using SiMon_Common.Enums;

namespace SiMon_Common.Services
{
    public class ProfileLoginService : IProfileLoginService
    {
        private readonly ISimonDialogService _DialogService;
        private readonly ILocalStorageService _LocalStorageService;
        private readonly IProfileStringService _ProfileStringService;
        private readonly ICredentialService _CredentialService;
        private readonly IHostLoginService _HostLoginService;

        public ProfileLoginService(ISimonDialogService dialogService, ILocalStorageService localStorageService, IProfileStringService profileStringService,
                                   ICredentialService credentialService, IHostLoginService hostLoginService) {
            _DialogService = dialogService;
            _LocalStorageService = localStorageService;
            _ProfileStringService = profileStringService;
            _CredentialService = credentialService;
            _HostLoginService = hostLoginService;
        }

        /// <summary>
        /// Resolves a startup profile string to a stored profile, then logs in. An empty, unmatched
        /// or unknown string never reaches the host; the caller gets a ProfileNotFound result
        /// with no profile.
        /// </summary>
        public async Task<ProfileLoginResults> LoginProfileByProfileName(string profileString, clsHostLoginOptions? options = null) {
            clsUserProfile? profile = await EvaluateProfileString(profileString);
            if (profile == null) {
                await _DialogService.SendNotification("Profile not found", "Profile for startup parameter not found, please add profile and restart");
                clsHostLoginResultArgs voidResult = new clsHostLoginResultArgs(UnsuccessfulHostRequestReason.ProfileNotFound, UnsuccessfulHostRequestReason.Unknown);
                return new ProfileLoginResults(null, voidResult);
            }

            return await LoginProfile(profile, options);
        }

        /// <summary>
        /// Obtains a password first and stops with InvalidPassword if none is available, so the
        /// host is only contacted with a password in hand.
        /// </summary>
        public async Task<ProfileLoginResults> LoginProfile(clsUserProfile profile, clsHostLoginOptions? options = null) {
            var (password, shouldRemember) = await AssureProfilePassword(profile);
            if (password == null) {
                clsHostLoginResultArgs voidResult = new clsHostLoginResultArgs(UnsuccessfulHostRequestReason.InvalidPassword, UnsuccessfulHostRequestReason.Unknown);
                return new ProfileLoginResults(profile, voidResult);
            }

            // Per the failure message this value is in seconds; it defaults to 10 when no setting
            // is stored.
            int hostLoginTimeout = await GetHostLoginTimeout();
            
            // Host login notifications are turned off because this method sends its own failure
            // notification below.
            IHostLogin hostLogin = _HostLoginService.GetLogin(profile.Port, sendNotifications: false, hostLoginTimeout);
            clsHostLoginResultArgs hostLoginResult= await hostLogin.TryLoginAsync(profile, password, options);

            bool loginSuccessful = hostLoginResult.WasSuccessful;

            if (!loginSuccessful) {
                // Any unsuccessful result gets the same timeout or offline message, whatever the
                // reason inside hostLoginResult.
                await _DialogService.SendNotification("Login not successful", $"Could not login, host did not respond in time or host is currently offline. Try increasing the timeout value in the settings page (current value: {hostLoginTimeout} seconds)");
                return new ProfileLoginResults(profile, hostLoginResult);
            }

            // Only true for a password typed into the dialog with remember selected. Stored
            // credentials come back with false, so they are never written again.
            if (shouldRemember) {
                _CredentialService.WriteCredentials(profile, password);
            }

            return new ProfileLoginResults(profile, hostLoginResult);
        }

        /// <summary>
        /// Extended syntax is checked first because IsSimpleMatch accepts any non-blank string. An
        /// extended string that matches no stored profile returns null and does not fall back to a
        /// display-name lookup. For example, "user@host/0" is compared using profile equality,
        /// while "My Profile" is compared with DisplayName.
        /// </summary>
        private async Task<clsUserProfile?> EvaluateProfileString(string profileString) {
            if (String.IsNullOrWhiteSpace(profileString)) return null;

            var allProfiles = await _LocalStorageService.GetUserProfiles();

            if (_ProfileStringService.IsExtendedMatch(profileString)) {
                var tempProfile = CreateProfileFromExtendedMatch(profileString);
                return allProfiles.Find(profile => profile.Equals(tempProfile));
            }
            if (_ProfileStringService.IsSimpleMatch(profileString)) {
                return allProfiles.Find(profile => profile.DisplayName.Equals(profileString));
            }
            return null;
        }

        private async Task<int> GetHostLoginTimeout() {
            return await _LocalStorageService.GetStoredTimeoutSetting("TimeoutLoginAttempt", 10);
        }

        /// <summary>
        /// Only the login name, host and group flag go into the temporary profile. It is used
        /// solely as the comparison value for finding a stored profile.
        /// </summary>
        private clsUserProfile? CreateProfileFromExtendedMatch(string profileString) {
            var result = _ProfileStringService.GetExtendedMatch(profileString);
            if (result == null) return null;

            string username = result.LoginName;
            string hostname = result.HostIdentifier;
            UserProfileType type = result.ProfileType;

            return clsUserProfile.CreateUser(username, hostname, type == UserProfileType.Group, "", "No group", true);
        }

        /// <summary>
        /// Returns a null password and false for every outcome other than a returned, non-null
        /// password. A stored credential is returned without showing a dialog.
        /// </summary>
        private async Task<(string?, bool)> AssureProfilePassword(clsUserProfile profile) {
            string? password = null;
            bool shouldRemember = false;

            if (_CredentialService.TryReadCredentials(profile, out password)) return (password, false);

            PasswordRequestResult passwordResult = default;
            var requestResult = await _DialogService.SendPasswordRequest(
                "Enter password",
                "Profile has no stored password. Please enter password:");
            // The three handlers cover a returned password, a cancelled dialog and a wrong
            // password, in that order. Only the wrong-password handler notifies the user.
            await requestResult.Match(async x => {
                password = x.Password;
                shouldRemember = x.ShouldRemember;
                passwordResult = PasswordRequestResult.ReturnedPassword;
            },
            async x => {
                passwordResult = PasswordRequestResult.Cancelled;
            },
            async x => {
                passwordResult = PasswordRequestResult.WrongPassord;
                await _DialogService.SendNotification("Password incorrect", "Password was incorrect");
            });

            if (passwordResult != PasswordRequestResult.ReturnedPassword) return (null, false);
            // A returned result can still carry a null password, so this check is needed on top of
            // the result check.
            if (password == null) {
                await _DialogService.SendNotification("No password provided", "No password was provided");
                return (null, false);
            }

            return (password, shouldRemember);
        }


    }
}
