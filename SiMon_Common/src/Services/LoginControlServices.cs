/*
 * Bundles the storage, localisation, credential, host login, dialog, logging, crypto and time
 * services that login controls need into one object, so they travel as a single dependency.
 */
using SiMon_Common.Interfaces.Facade;
using SiMon_Common.Interfaces.Services;
using SiMon_Classes;
   
namespace SiMon_Common.Services;

public class LoginControlServices : ILoginControlServices
{
    public LoginControlServices(ILocalStorageService localStorageService, ILocalisationService localisationService, 
        ICredentialService credentialService, IHostLoginService hostLoginService, ISimonDialogService dialogService, ILogger loggingService, 
        SiMon_Common.Interfaces.Services.ICryptoService cryptoService, SiMon_Common.Interfaces.Services.ITimeService timeService)
    {
        // Arguments are stored as given, with no null checks, and the getter-only properties
        // cannot change after construction.
        LocalStorageService = localStorageService;
        LocalisationService = localisationService;
        CredentialService = credentialService;
        HostLoginService = hostLoginService;
        DialogService = dialogService;
        LoggingService = loggingService;
        CryptoService = cryptoService;
        TimeService = timeService;
    }

    public ILocalStorageService LocalStorageService { get; }
    public ICredentialService CredentialService { get; }
    public IHostLoginService HostLoginService { get; }
    public ISimonDialogService DialogService { get; }
    public ILogger LoggingService { get; }
    public ICryptoService CryptoService { get; }
    public ILocalisationService LocalisationService { get; }
    public ITimeService TimeService { get; }
}
