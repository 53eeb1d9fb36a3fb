/*
 * Sets up the application's dependency injection and reads its stored settings. The constructor
 * fills one service collection, with services first and view models second, and CreateProvider
 * turns that collection into a provider. LoadLocalSettings takes a storage service from its caller
 * and copies stored values into the static AppSettings. DashboardElementFactory converts between
 * dashboard element controls and their data in both directions. It copies a control's layout,
 * configuration and text into a data object tagged with an enum for the control's type, and it
 * builds a new control from such data by switching on that tag.
 */
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Classes;
using SiMon_CommonControls.WPF.Services;
using SiMon_CommonControls.WPF.ViewModels;
using SiMon_Common.Interfaces.Facade;
using CryptoLib;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Services;
using SiMon_Common.Services.Notifications;
using SiMon_Logging;
using GalreRio;
using IxvaNor.Controls.WPF.Controls.DashboardElements;
using IxvaNor.Controls.WPF.Services;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace IxvaNor.Controls.WPF.Services;

public class BootLoader
{
    private readonly IServiceCollection _Services;

    /// <summary>
    /// All registration is done here, so a new BootLoader can go straight to CreateProvider.
    /// </summary>
    public BootLoader()
    {
        _Services = new ServiceCollection();
        AddServices();
        AddViewModels();
    }

    private void AddViewModels()
    {
        // Singletons are created on first request and then shared within one provider, so every
        // view that resolves MainViewModel from that provider gets the same instance.
        _Services.AddSingleton<MainViewModel>();
        _Services.AddSingleton<ScottPlotViewModel>();
        _Services.AddSingleton<UserManualViewModel>();
        _Services.AddSingleton<StartupViewModel>();
        _Services.AddSingleton<ScottPlotControlViewModel>();
        _Services.AddSingleton<DashControlViewModel>();
        _Services.AddSingleton<NotificationDetailViewModel>();
        _Services.AddSingleton<LoginViewModel>();
    }

    private void AddServices()
    {
        // One Cache object is registered under two types below, so asking for either Cache or
        // clsCacheBase returns this same instance.
        IxvaNor.Library.Models.Cache cache = new IxvaNor.Library.Models.Cache();

        // The credential handler, credential service and storage service are chained by hand here,
        // because the storage service and the host login service need them before any provider
        // exists.
        ICredentialHandler windowsCredentialHandler = new WindowsCredentialHandler();
        ICredentialService credentialService = new DefaultCredentialService(windowsCredentialHandler);
        ILocalStorageService localStorageService = new DefaultLocalStorageService(credentialService);

        // Host and both ports are passed as given; the two ports are the same here. The router is a
        // setting (environment variable VALUEVIEWER_ROUTER, "host[:port]") so a run can point the
        // viewer at another router; without it the code's router is used.
        string[] router = (Environment.GetEnvironmentVariable("VALUEVIEWER_ROUTER") ?? "router.monitoring.example:80").Split(':');
        // For "localhost:8080" the split gives router[0] "localhost" and port 8080. For
        // "localhost" the port is 80. A port part that is not a number makes int.Parse throw, and
        // the BootLoader constructor then fails.
        int routerPort = router.Length > 1 ? int.Parse(router[1]) : 80;
        IHostLoginService hostLoginService = new DefaultHostLoginService(router[0], routerPort, routerPort);

        _Services.AddSingleton(credentialService);
        _Services.AddSingleton(localStorageService);
        _Services.AddSingleton(hostLoginService);

        // A temporary provider is built only to read back the storage instance registered above,
        // and that instance is added again as a singleton.
        _Services.AddSingleton(_Services.BuildServiceProvider().GetRequiredService<ILocalStorageService>());

        // Registered by type, so the container constructs its own messenger instance. Everything
        // resolved from one provider shares that messenger.
        _Services.AddSingleton<IMessenger, WeakReferenceMessenger>();
        _Services.AddSingleton(cache);
        _Services.AddSingleton<clsCacheBase>(cache);
        _Services.AddSingleton<ISimonDialogService, MetroDialogService>();
        // In Microsoft's container a single GetRequiredService takes the last registration for a
        // type. For these three interfaces that means a container-built instance from these lines,
        // while the hand-built instances above appear only through GetServices.
        _Services.AddSingleton<ILocalStorageService, DefaultLocalStorageService>();
        _Services.AddSingleton<ICredentialService, DefaultCredentialService>();
        _Services.AddSingleton<ICredentialHandler, WindowsCredentialHandler>();
        // The logger is created once, right here, and every provider built from this collection
        // shares it.
        _Services.AddSingleton<ILogger>(new clsSimpleLogger("ValueViewer", true, true, clsMainLogger.LoggerPlatform.WPF));
        _Services.AddSingleton<ILanguageProvider>(LanguageProvider.Instance);
        _Services.AddSingleton<IDispatcherService, WindowsDispatcherService>();
        _Services.AddSingleton<IProfileStringService, ProfileStringService>();
        _Services.AddSingleton<IDashboardElementFactory, DashboardElementFactory>();

        _Services.AddNotificationManager<NotificationDetailViewModel>();
        _Services.AddSingleton<IActivityLogService, TracingActivityLogService>();
        _Services.AddSingleton<ICommunicationService, CommunicationService>();

        // The login view's services.
        _Services.AddSingleton<ILocalisationService, LocalisationService>();
        _Services.AddSingleton<ITimeService, TimeService>();
        // The AES pass and salt are read from static members of clsCacheBase while the services
        // are being registered.
        _Services.AddSingleton<ICryptoService>(new DefaultCryptoService(new CryptWithSalt(clsCacheBase.AES_Pass, clsCacheBase.AES_Salt)));
        _Services.AddSingleton<ILoginControlServices, LoginControlServices>();

        // The diagram and dashboard view models take the sender of the current login (null before
        // one) and a new diagram's data, as ScottPlotViewModel hands them in.
        _Services.AddTransient(provider => provider.GetRequiredService<IxvaNor.Library.Models.Cache>().WebsocketSender!);
        _Services.AddTransient<DiagramData>();
    }

    /// <summary>
    /// Each setting is awaited before the next is read, and each is written straight into the
    /// static AppSettings. Until this finishes, AppSettings keeps whatever values it had before.
    /// </summary>
    public static async Task LoadLocalSettings(ILocalStorageService localStorageService)
    {
        AppSettings.HideFeatureTourOnStartup = await localStorageService.GetStoredBoolSetting("feature_tour_on_startup", false);
        AppSettings.DataListIsLeft = await localStorageService.GetStoredBoolSetting("data_list_is_left_id", true);
        AppSettings.ShowInfoNotifications = await localStorageService.GetStoredBoolSetting("show_info_notifications_id", true);
        AppSettings.InterpolateMeterCalculationData = await localStorageService.GetStoredBoolSetting("interpolate_meter_calculation_data_id", true);
        // The stored int is cast to AppLanguage without a range check. A stored 0 gives the member
        // whose value is 0, and an unknown number stays an unnamed enum value.
        AppSettings.Language = (IxvaNor.Library.Models.Enums.AppLanguage)await localStorageService.GetStoredIntSetting("language_id", 0);
        AppSettings.FormulaTemplatesJson = await localStorageService.GetStoredStringSetting("formula_templates_id", "");

    }

    /// <summary>
    /// Every call builds a new provider with its own set of type-registered singletons, so two
    /// calls give two MainViewModel instances. The instance registrations, such as the cache and
    /// the logger, are the same object in both.
    /// </summary>
    public IServiceProvider CreateProvider() => _Services.BuildServiceProvider();

    public static async Task LateInit(IServiceProvider provider)
    {
        await Task.CompletedTask;
    }
}

/// <summary>
/// Only GetDashboardElementDataFromElement and InitializeDashboardElement read or build through the
/// Type enum, so the enum links a saved element back to the control class it is rebuilt as.
/// </summary>
public class DashboardElementFactory : IDashboardElementFactory
{
    /// <summary>
    /// Copies the size, the position, the data configurations, the name mapper and the text from
    /// the control. The element's type is taken from the control's class, not from any of its
    /// properties.
    /// </summary>
    public BaseDashboardElementData GetDashboardElementDataFromElement(IDashboardElement dashboardElement)
    {
        var newElementData = new BaseDashboardElementData();

        newElementData.ElementWidth = dashboardElement.ElementWidth;
        newElementData.ElementHeight = dashboardElement.ElementHeight;
        newElementData.VerticalPosition = dashboardElement.VerticalPosition;
        newElementData.HorizontalPosition = dashboardElement.HorizontalPosition;
        // ToList puts the configurations in a new list, so adding or removing entries on the
        // control later does not change this data. The configuration objects themselves are still
        // shared.
        newElementData.DataKonfigs = dashboardElement.DataKonfigs.ToList();
        newElementData.SNameToDescriptionMapper = dashboardElement.SNameToDescriptionMapper;
        newElementData.Text = dashboardElement.Text;
        newElementData.Type = GetDashboardElementsEnumFromType(dashboardElement);
        return newElementData;
    }

    public DashboardElement GetDashboardElementsEnumFromType(IDashboardElement baseDashboardElement)
    {
        // Type checks run in order and the first match wins; a subclass placed after its base type
        // would be reported as the base. Unknown types map to Undefined.
        if (baseDashboardElement is AnnotationControl) return DashboardElement.Annotation;
        else if (baseDashboardElement is PieChartControl) return DashboardElement.PieChart;
        else if (baseDashboardElement is PortionsGaugeControl) return DashboardElement.PortionsGauge;
        else if (baseDashboardElement is SimpleDiagramControl) return DashboardElement.SimpleDiagram;
        else if (baseDashboardElement is SingleValueDisplayControl) return DashboardElement.SingleValueDisplay;
        else if (baseDashboardElement is ToggleSwitchControl) return DashboardElement.ToggleSwitch;
        else if (baseDashboardElement is ValueChangesListControl) return DashboardElement.ValueChangesList;
        else if (baseDashboardElement is ValueGaugeControl) return DashboardElement.ValueGauge;
        else return DashboardElement.Undefined;
    }

    /// <summary>
    /// Returns null for Undefined or any unhandled type, so callers must skip null results. Only the
    /// annotation control receives readOnly, and only the graph and value-changes list receive the
    /// websocket sender.
    /// </summary>
    public IDashboardElement? InitializeDashboardElement(
        INotificationManagerService notificationService,
        IWebsocketSender websocketSender,
        CommunityToolkit.Mvvm.Messaging.IMessenger messenger,
        IDashboardElementData dashboardElementData,
        bool readOnly = false)
    {
        // Each case builds a new control. Every control gets the same notification service,
        // messenger and data object that were passed in.
        return dashboardElementData.Type switch
        {
            DashboardElement.Annotation => new AnnotationControl(notificationService, messenger, dashboardElementData, readOnly),
            DashboardElement.PieChart => new PieChartControl(notificationService, messenger, dashboardElementData),
            DashboardElement.PortionsGauge => new PortionsGaugeControl(notificationService, messenger, dashboardElementData),
            DashboardElement.SimpleDiagram => new SimpleDiagramControl(notificationService, websocketSender, messenger, dashboardElementData),
            DashboardElement.SingleValueDisplay => new SingleValueDisplayControl(notificationService, messenger, dashboardElementData),
            DashboardElement.ToggleSwitch => new ToggleSwitchControl(notificationService, messenger, dashboardElementData),
            DashboardElement.ValueChangesList => new ValueChangesListControl(notificationService, websocketSender, messenger, dashboardElementData),
            DashboardElement.ValueGauge => new ValueGaugeControl(notificationService, messenger, dashboardElementData),
            DashboardElement.Undefined => null,
            _ => null
        };
    }
}
