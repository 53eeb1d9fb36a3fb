using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common.Interfaces.Facade;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Messages;
using SiMon_Common.Models;
using SiMon_Common.Services;
using System.Diagnostics.CodeAnalysis;

namespace SiMon_CommonControls.WPF.ViewModels;

/// <summary>
/// View model of the LoginControl: logs a profile in through ProfileLoginService and sends the outcome,
/// successful or not, as a UserLoginAttemptMessage on the messenger.
/// </summary>
public partial class LoginViewModel : ObservableObject
{
    private readonly ILoginControlServices _Services;
    private readonly IProfileStringService _ProfileStringService;
    private readonly IMessenger _Messenger;

    public LoginViewModel(ILoginControlServices services, IProfileStringService profileStringService, IMessenger messenger)
    {
        _Services = services;
        _ProfileStringService = profileStringService;
        _Messenger = messenger;
    }

    /// <summary>
    /// "user@host[:port]" ("/1" appended for a group), or the display name of a stored profile.
    /// </summary>
    [ObservableProperty]
    private string _ProfileString = "";

    [ObservableProperty]
    private bool _RememberPassword;

    /// <summary>
    /// Set by the view from its PasswordBox. When empty, the stored password is used, else the user is asked.
    /// </summary>
    public string Password { get; set; } = "";

    [RelayCommand]
    private async Task Login()
    {
        bool typedPassword = !string.IsNullOrEmpty(Password);
        var loginService = new ProfileLoginService(_Services.DialogService, _Services.LocalStorageService, _ProfileStringService,
            typedPassword ? new TypedPasswordCredentialService(_Services.CredentialService, Password) : _Services.CredentialService,
            _Services.HostLoginService);

        ProfileParams? profileParams = _ProfileStringService.GetExtendedMatch(ProfileString.Contains('/') ? ProfileString : ProfileString + "/0");
        ProfileLoginResults result;
        if (profileParams == null)
        {
            result = await loginService.LoginProfileByProfileName(ProfileString);
        }
        else
        {
            var profile = clsUserProfile.CreateUser(profileParams.LoginName, profileParams.HostIdentifier, profileParams.ProfileType == UserProfileType.Group, "", "No group", true);
            profile.Port = profileParams.Port;
            result = await loginService.LoginProfile(profile);
        }

        var hostLoginResult = result.HostLoginResult;
        // Like ProfileLoginService, a typed password is only remembered after a successful login.
        if (hostLoginResult.WasSuccessful && typedPassword && RememberPassword)
            _Services.CredentialService.WriteCredentials(result.Profile, Password);

        _Messenger.Send(new UserLoginAttemptMessage(hostLoginResult.WasSuccessful, hostLoginResult.ResultingSocket, result.Profile));
    }

    /// <summary>
    /// Hands ProfileLoginService the password typed into the view in place of a stored one; writing goes
    /// to the stored credentials.
    /// </summary>
    private class TypedPasswordCredentialService(ICredentialService stored, string password) : ICredentialService
    {
        public bool TryReadCredentials(clsUserProfile profile, [NotNullWhen(true)] out string readPassword)
        {
            readPassword = password;
            return true;
        }

        public string ReadCredentials(clsUserProfile profile) => password;
        public void WriteCredentials(clsUserProfile profile, string newPassword) => stored.WriteCredentials(profile, newPassword);
        public void RemoveStoredCredentials(clsUserProfile profile) => stored.RemoveStoredCredentials(profile);
        public void RemoveStoredCredentials() => stored.RemoveStoredCredentials();
    }
}
