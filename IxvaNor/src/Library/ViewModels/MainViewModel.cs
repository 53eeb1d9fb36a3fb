using System.Collections.Concurrent;
using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using MahApps.Metro.Controls.Dialogs;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using SiMon_Common.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels;
using IxvaNor.Library.Web;
using IxvaNor.Controls.WPF.ViewModels;
using System.Diagnostics.CodeAnalysis;
using GalreRio;
using ScottPlot.WPF;
using IxvaNor.Library.Models.Messages;
using SiMon_Languages;

namespace IxvaNor.Library.ViewModels;

/// <summary>
/// View model of the main window. Handles the login, the loading of the user's configurations and the busy state.
/// </summary>
public partial class MainViewModel : ViewModelBase
{
    private readonly Cache _Cache;
    private readonly ILogger _Logger;
    private Action? _CancelAction;
    private CancellationTokenSource? _TokenSource = null;


    /// <summary>
    /// Gets the service responsible for displaying and managing dialog interactions within the application.
    /// </summary>
    /// <remarks>Use this property to access dialog functionality provided by an implementation of
    /// ISimonDialogService. The service abstracts dialog operations, allowing for consistent user interaction across
    /// the application. This property is useful when you need to show alerts, confirmations, or custom dialogs from
    /// within ViewModels or other UI logic.</remarks>
    public ISimonDialogService DialogService { get; }

    /// <summary>
    /// Gets the <see cref="IMessenger"/> instance used for sending and receiving messages between components.
    /// </summary>
    public IMessenger Messenger { get; }

    /// <summary>
    /// Gets the service responsible for managing local data storage operations.
    /// </summary>
    /// <remarks>Use this service to store, retrieve, and delete data persistently on the local device.
    /// The underlying storage mechanism and supported data types depend on the implementation of the
    /// service.</remarks>
    public ILocalStorageService LocalStorageService { get; }

    public IProfileStringService ProfileStringService { get; }

    public ICredentialService CredentialService { get; }

    public IHostLoginService HostLoginService { get; }

    /// <summary>
    /// Gets the factory used for creating dashboard element instances within the application.
    /// </summary>
    public IDashboardElementFactory DashboardElementFactory { get; }

    #region Observable Properties

    /// <summary>
    /// Gets or sets the view model shown as overlay (the user manual).
    /// </summary>
    [ObservableProperty]
    private BaseViewModel _OverlayingViewModel;

    /// <summary>
    /// Gets or sets whether a busy indicator is shown.
    /// </summary>
    [ObservableProperty]
    private bool _IsBusy;

    [ObservableProperty]
    private clsUserProfile? _UserProfile = null;

    /// <summary>
    /// Gets the currently active content displayed in the view as a ScottPlotViewModel.
    /// </summary>
    [ObservableProperty]
    private ScottPlotViewModel? _CurrentContent = null;

    /// <summary>
    /// Gets or sets whether the current process has a determinate progress value that can be displayed.
    /// When false, an indeterminate progress indicator is shown instead.
    /// </summary>
    [ObservableProperty]
    private bool _BusyHasProgress = false;

    [ObservableProperty]
    private double _BusyProgress = 0;

    [ObservableProperty]
    private string _ProgressBarText = "0%";

    /// <summary>
    /// Gets or sets the current language provider for the application.
    /// </summary>
    [ObservableProperty]
    public partial ILanguageProvider LanguageProvider { get; set; }

    /// <summary>
    /// Gets or sets the text that's displayed in the window Title.
    /// </summary>
    [ObservableProperty]
    private string _WindowTitle = "";

    /// <summary>
    /// Gets or sets the service that manages notifications within the application.
    /// </summary>
    /// <remarks>Use this property to access the notification manager service responsible for
    /// handling all application notifications. Setting this property to a new value allows for customizing or replacing
    /// the notification mechanism, which can be useful for testing or implementing alternative notification workflows.
    /// The implementation of <see cref="INotificationManagerService"/> determines how notifications are displayed and
    /// managed.</remarks>
    [ObservableProperty]
    public partial INotificationManagerService NotificationService { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the user manual is open.
    /// By default it's set to false
    /// </summary>
    [ObservableProperty]
    private bool _UserManualIsOpen = false;

    /// <summary>
    /// Gets or sets a value indicating whether ghost writing is allowed.
    /// Default set to false
    /// </summary>
    [ObservableProperty]
    private bool _AllowGhostWriting = false;

    #endregion Observable Properties

    #region Constructor

    /// <summary>
    /// Class constructor
    /// </summary>
    public MainViewModel(ISimonDialogService dialogService, Cache cache, IMessenger messenger, ILogger logger
        , ILocalStorageService localStorageService, ILanguageProvider languageProvider, INotificationManagerService notificationService
        , IProfileStringService profileStringService, ICredentialService credentialService, IHostLoginService hostLoginService
        , IDashboardElementFactory dashboardElementFactory)
    {
        DialogService = dialogService;
        _Cache = cache;
        _Logger = logger;
        LocalStorageService = localStorageService;
        Messenger = messenger;
        LanguageProvider = languageProvider;
        NotificationService = notificationService;
        ProfileStringService = profileStringService;
        CredentialService = credentialService;
        HostLoginService = hostLoginService;
        DashboardElementFactory = dashboardElementFactory;

        // The overlay always holds the user manual; opening and closing only toggle
        // UserManualIsOpen.
        OverlayingViewModel = new UserManualViewModel(messenger);

        // Registering with this instance as recipient ties the handlers to this view model's
        // lifetime in the messenger.
        Messenger.Register<BusyMessage>(this, BusyMessageHandler);
        Messenger.Register<BusyProgressMessage>(this, BusyProgressMessageHandler);
        Messenger.Register<OpenUserManualMessage>(this, OpenUserManualMessageHandler);
        // The login view reports each attempt; the logout asks to close the content.
        Messenger.Register<UserLoginAttemptMessage>(this, (recipient, message) => LoginCommand.Execute(message));
        Messenger.Register<CloseControlRequestMessage>(this, CloseControlRequestMessageHandler);
    }

    #endregion Constructor

    #region RelayCommands

    /// <summary>
    /// Executes the cancellation action, if one is registered.
    /// </summary>
    /// <remarks>If no cancellation action has been registered, this method does nothing. This method is
    /// typically invoked as a command handler to cancel an ongoing operation.</remarks>
    [RelayCommand]
    private void CancellationPressed()
    {
        _CancelAction?.Invoke();
    }

    /// <summary>
    /// Removes the specified configuration container from the current content's configuration collection.
    /// </summary>
    /// <remarks>If the specified configuration container is not found in the collection, no action is taken.
    /// If either the current content or its configuration collection is null, the method returns without
    /// making any changes.</remarks>
    /// <param name="containerToRemove">The configuration container to remove from the configurations. Must not be null.</param>
    [RelayCommand]
    private void RemoveConfig(ConfigurationContainer containerToRemove)
    {
        // CurrentContent.Configurations is replaced on each login by SetConfig, so removal acts on
        // the list of the current user.
        if (CurrentContent == null || containerToRemove == null || CurrentContent.Configurations == null)
            return;

        CurrentContent.Configurations.Remove(containerToRemove);
    }

    /// <summary>
    /// Sends a request to close the control because the logout button was pressed.
    /// </summary>
    [RelayCommand]
    private void SendLogoutMessage()
    {
        // The code "01" together with the text tells the receiver that the close was asked for by
        // the logout button.
        Messenger.Send(new CloseControlRequestMessage("01", "Logout Button was pressed"));
    }

    /// <summary>
    /// Closes the user manual interface
    /// </summary>
    [RelayCommand]
    private void CloseUserManual()
    {
        UserManualIsOpen = false;
    }

    [RelayCommand]
    private async Task OpenDialog()
    {
        await DialogService.SendUserInputRequest("This is a Test", "Test", "");
    }

    /// <summary>
    /// Asks the user for a new configuration name and sets it as the title of the configuration
    /// </summary>
    [RelayCommand]
    private async Task EditName(ConfigurationContainer? container)
    {
        if (CurrentContent == null) return;

        // The prompt follows the app language; every language other than English gets the German
        // text. The current title is offered as the default input.
        var result = AppSettings.Language switch
        {
            AppLanguage.English => await DialogService.SendUserInputRequest("Enter new name for Config", "", container.Title),
            _ => await DialogService.SendUserInputRequest("Konfigurations-Namen eingeben", "", container.Title),
        };

        // IsT0 marks the case where the user entered text; any other result, such as a cancelled
        // dialog, keeps the old title.
        if (!result.IsT0)
        {
            return;
        }
        container.Title = result.AsT0;
    }

    [RelayCommand]
    private void MoveTabToUser(ConfigurationContainer container)
    {
        if (CurrentContent == null) return;

        // Selection mode is started first, and the container to hand over is stored on the content
        // for when a target user is picked.
        CurrentContent.StartGhostWritingSelectionCommand.Execute(null);
        CurrentContent.ConfigToMoveToUser = container;
    }

    /// <summary>
    /// Handles a login attempt: sets up the websocket, loads the config data and creates the content.
    /// </summary>
    [RelayCommand]
    private async Task Login(UserLoginAttemptMessage m)
    {
        // A failed attempt only informs the user; profile, cache and content stay unchanged.
        if(!m.WasSuccessful)
        {
            await DialogService.SendNotification("Login not successful", "Could not login");
            return;
        }
        IWebsocket? socket = m.ResultingSocket;
        // Every other reader takes the profile from here, so it must be assigned before the admin
        // setting and the content are built from it.
        UserProfile = m.Profile; //THE ONLY PLACE THIS IS ALLOWED

        if (socket != null)
        {
            // The sender, handler and socket are stored together so the rest of the app always
            // talks through the one handler created for this login.
            WebsocketHandler? handler = new(_Cache, socket, Messenger, _Logger);
            _Cache.WebsocketSender = handler.Sender;
            _Cache.WebsocketHandler = handler;
            _Cache.Websocket = socket;

            // Cleared before loading so the check below sees only data received over this
            // connection, not entries from an earlier login.
            _Cache.NewDKCacheDictionary.Clear();

            // LoadConfigData needs the cache entries set above, so these steps must stay in this
            // order.
            await LoadConfigData(handler);
        }

        // A login without a profile keeps the socket and loaded data but creates no content.
        if (UserProfile == null)
            return;

        AppSettings.SetIsUserAdminSetting(UserProfile);
        // Ghost writing, that is moving a configuration to another user, is offered only to admin
        // users.
        AllowGhostWriting = AppSettings.IsAdminUser;
        CurrentContent = new ScottPlotViewModel(_Cache, DialogService, Messenger, _Logger, LocalStorageService, LanguageProvider, NotificationService, DashboardElementFactory);

        if (CurrentContent is ScottPlotViewModel content)
        {
            // With an empty cache dictionary the content exists but has no configurations assigned
            // and no profile set.
            if (_Cache.NewDKCacheDictionary.Count == 0)
                return;

            SetConfig(content, _Cache, UserProfile.LoginName);
            content.UserProfile = UserProfile;
        }
    }

    /// <summary>
    /// Reads the user's configuration entry, whose name is formed from the "xVV_" prefix and the
    /// login name, and replaces the view model's configuration list with its parsed content. When
    /// the entry is absent, an empty string is passed to the JSON loader.
    /// </summary>
    public static void SetConfig(ScottPlotViewModel vm, Cache cache, string loginName)
    {
        clsDataKonfig? VVConfigDK = DataHandler.GetConfigDKFromCache(cache, loginName, "xVV_");
        string configString = "";

        if (VVConfigDK != null)
            configString = modWebsocket.DecompressString(VVConfigDK.LastValue);

        vm.Configurations = FileHandler.LoadConfigurationFromJson(configString);
    }

    #endregion RelayCommands

    #region MessageHandlers

    /// <summary>
    /// Every busy change resets to indeterminate progress at "0%", so percent values from an
    /// earlier operation never appear on a new one. The cancel action is replaced each time, and
    /// becomes null when the message carries none.
    /// </summary>
    private void BusyMessageHandler(object recipient, BusyMessage message)
    {
        BusyHasProgress = false;
        ProgressBarText = "0%";
        IsBusy = message.IsBusy;
        _CancelAction = message.CancelAction;
    }

    private void BusyProgressMessageHandler(object recipient, BusyProgressMessage message)
    {
        // Progress arriving when nothing is busy is ignored, so late updates cannot show a bar
        // after the work has finished.
        if (!IsBusy)
            return;

        // Switches the indicator to determinate mode; it stays so until the next BusyMessage
        // resets it.
        BusyHasProgress = true;
        BusyProgress = message.Value;
        ProgressBarText = message.Text;
    }

    private void OpenUserManualMessageHandler(object recipient, OpenUserManualMessage message)
    {
        UserManualIsOpen = true;
    }

    /// <summary>
    /// The logout ("01") closes this login's connection and returns to the login view.
    /// </summary>
    private void CloseControlRequestMessageHandler(object recipient, CloseControlRequestMessage message)
    {
        if (message.Identifier != "01")
            return;

        _Cache.Websocket?.ManuallyClose();
        CurrentContent = null;
    }

    #endregion MessageHandlers

    #region Non-Commands

    /// <summary>
    /// Opens the init request for this handler's sender and, only if it succeeds, resets the
    /// cache's macro, image, formula and schema stores so they refill from the new connection. A
    /// null sender throws before any busy state is set. A second call while one is running throws
    /// instead of starting another request.
    /// </summary>
    private async Task LoadConfigData(IWebsocketHandler handler)
    {
        IWebsocketSender? websocketSender = handler.Sender;

        if (websocketSender == null)
        {
            throw new ArgumentException($"{string.Format(Resources.was_null, nameof(websocketSender))}");
        }

        // _TokenSource doubles as the "request in flight" marker; it is set before the await and
        // cleared in finally, so a second overlapping load is refused here.
        if (_TokenSource != null)
        {
            throw new ArgumentException($"{string.Format(Resources.was_not_null_cancel_prev_request, nameof(_TokenSource))}");
        }

        try
        {
            IsBusy = true;

            _TokenSource = new CancellationTokenSource();
            CancellationToken token = _TokenSource.Token;

            // Any exception, including cancellation through the token, is logged and swallowed
            // below, so the caller continues as if loading ended; the caches are then left as they
            // were.
            bool connectRequestSuccessful = await websocketSender.SendInitRequestAndWaitForAnswerAsync(token);

            if (!connectRequestSuccessful)
            {
                await DialogService.SendNotification("Could not load Data", "Config Data could not be loaded");
                return;
            }

            // This block is reached only when the server answered the init request, so the system
            // variables are refilled and the cached stores are emptied only for a confirmed
            // connection.
            _Cache.FillXNSystemVariables();
            _Cache.AllgMacro = "";
            _Cache.CachedMacros.Clear();
            _Cache.CachedImages.Clear();
            _Cache.CachedFormeln.Clear();
            _Cache.CachedMacroVorlagen.Clear();
            _Cache.CachedSchemaXAML.Clear();
        }
        catch (Exception ex)
        {
            _Logger.LogError(ex);
        }
        finally
        {
            // Runs on every exit, including the early return after a failed request, so the busy
            // overlay always hides and a later load is not blocked by a leftover token source.
            IsBusy = false;
            _TokenSource = null;
        }


    }
    #endregion Non-Commands
}
