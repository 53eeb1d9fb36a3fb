/*
 * Groups eight get-only service properties into one facade, so a consumer receives storage,
 * credential, host-login, dialog, logging, crypto, localisation and time services through a single
 * dependency.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;

namespace SiMon_Common.Interfaces.Facade;

public interface ILoginControlServices
{
    public ILocalStorageService LocalStorageService { get; }

    public ICredentialService CredentialService { get; }

    public IHostLoginService HostLoginService { get; }

    public ISimonDialogService DialogService { get; }

    public ILogger LoggingService { get; }

    public ICryptoService CryptoService { get; }

    public ILocalisationService LocalisationService { get; }

    public ITimeService TimeService { get; }
}
