using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Classes;
using SiMon_CommonControls.WPF.Services;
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

/// <summary>
/// Builds the dependency injection container for the viewer; the constructor registers everything,
/// so the collection is complete before CreateProvider is called.
/// </summary>
public class BootLoader
{
    private readonly IServiceCollection _Services;

    public BootLoader()
    {
        _Services = new ServiceCollection();
        AddServices();
        AddViewModels();
    }

    private void AddViewModels()
    {
        _Services.AddSingleton<MainViewModel>();
        _Services.AddSingleton<ScottPlotViewModel>();
        _Services.AddSingleton<UserManualViewModel>();
        _Services.AddSingleton<StartupViewModel>();
        _Services.AddSingleton<ScottPlotControlViewModel>();
        _Services.AddSingleton<DashControlViewModel>();
        _Services.AddSingleton<NotificationDetailViewModel>();
    }

    private void AddServices()
    {
        IxvaNor.Library.Models.Cache cache = new IxvaNor.Library.Models.Cache();

        ICredentialHandler _WindowsCredentialHandler = new WindowsCredentialHandler();
        ICredentialService _CredentialService = new DefaultCredentialService(_WindowsCredentialHandler);
        ILocalStorageService _LocalStorageService = new DefaultLocalStorageService(_CredentialService);

        // Host and both ports are passed as given; the two ports are the same here.
        IHostLoginService hostLoginService = new DefaultHostLoginService("router.monitoring.example", 80, 80);

        _Services.AddSingleton(_CredentialService);
        _Services.AddSingleton(_LocalStorageService);
        _Services.AddSingleton(hostLoginService);

        // Builds a throwaway provider only to resolve the instance registered just above.
        // Singletons created by this provider are not shared with the provider returned by
        // CreateProvider.
        _Services.AddSingleton(_Services.BuildServiceProvider().GetRequiredService<ILocalStorageService>());

        _Services.AddSingleton<IMessenger, WeakReferenceMessenger>();
        _Services.AddSingleton(cache);
        // Registering the same cache object under both types makes either type resolve to one
        // shared instance.
        _Services.AddSingleton<clsCacheBase>(cache);
        _Services.AddSingleton<ISimonDialogService, MetroDialogService>();
        // A second registration for the same interface: a single resolve returns this type-based
        // registration, because the last registration wins, while an enumerable resolve yields
        // both registrations.
        _Services.AddSingleton<ILocalStorageService, DefaultLocalStorageService>();
        _Services.AddSingleton<ICredentialService, DefaultCredentialService>();
        _Services.AddSingleton<ICredentialHandler, WindowsCredentialHandler>();
        _Services.AddSingleton<ILogger>(new clsSimpleLogger("ValueViewer", true, true, clsMainLogger.LoggerPlatform.WPF, SimonLogLevel.Debug));
        _Services.AddSingleton<ILanguageProvider, LanguageProvider>();
        _Services.AddSingleton<IDispatcherService, WindowsDispatcherService>();
        _Services.AddSingleton<IProfileStringService, ProfileStringService>();
        _Services.AddSingleton<IDashboardElementFactory, DashboardElementFactory>();

        _Services.AddNotificationManager<NotificationDetailViewModel>();
    }

    public static async Task LoadLocalSettings(ILocalStorageService localStorageService)
    {
        // Each setting falls back to its default when nothing is stored, so a first run gets these
        // values.
        AppSettings.HideFeatureTourOnStartup = await localStorageService.GetStoredBoolSetting("feature_tour_on_startup", false);
        AppSettings.DataListIsLeft = await localStorageService.GetStoredBoolSetting("data_list_is_left_id", true);
        AppSettings.ShowInfoNotifications = await localStorageService.GetStoredBoolSetting("show_info_notifications_id", true);
        AppSettings.InterpolateMeterCalculationData = await localStorageService.GetStoredBoolSetting("interpolate_meter_calculation_data_id", true);
        // The stored integer is cast straight to the enum, so a stored value outside the defined
        // members is kept as an undefined enum value.
        AppSettings.Language = (IxvaNor.Library.Models.Enums.AppLanguage)await localStorageService.GetStoredIntSetting("language_id", 0);
        AppSettings.FormulaTemplatesJson = await localStorageService.GetStoredStringSetting("formula_templates_id", "");

    }

    /// <summary>
    /// Each call builds a new provider, and each provider has its own singleton instances.
    /// </summary>
    public IServiceProvider CreateProvider() => _Services.BuildServiceProvider();

    /// <summary>
    /// Currently only completes; it is kept awaitable so callers can keep the same startup
    /// sequence.
    /// </summary>
    public static async Task LateInit(IServiceProvider provider)
    {
        await Task.CompletedTask;
    }
}

public class DashboardElementFactory : IDashboardElementFactory
{
    public BaseDashboardElementData GetDashboardElementDataFromElement(IDashboardElement dashboardElement)
    {
        var newElementData = new BaseDashboardElementData();

        newElementData.ElementWidth = dashboardElement.ElementWidth;
        newElementData.ElementHeight = dashboardElement.ElementHeight;
        newElementData.VerticalPosition = dashboardElement.VerticalPosition;
        newElementData.HorizontalPosition = dashboardElement.HorizontalPosition;
        // Copies the configurations into a new list, so later changes to the element's collection
        // do not alter the stored data.
        newElementData.DataKonfigs = dashboardElement.DataKonfigs.ToList();
        // The mapper is assigned by reference, not copied.
        newElementData.SNameToDescriptionMapper = dashboardElement.SNameToDescriptionMapper;
        newElementData.Text = dashboardElement.Text;
        newElementData.Type = GetDashboardElementsEnumFromType(dashboardElement);
        return newElementData;
    }

    public DashboardElement GetDashboardElementsEnumFromType(IDashboardElement baseDashboardElement)
    {
        // Type checks run in order and the first match wins; a subclass placed after its base type
        // would be reported as the base. Unknown types map to Invalid.
        if (baseDashboardElement is AnnotationControl) return DashboardElement.Annotation;
        else if (baseDashboardElement is PieChartControl) return DashboardElement.PieGauge;
        else if (baseDashboardElement is PortionsGaugeControl) return DashboardElement.PortionsGauge;
        else if (baseDashboardElement is SimpleDiagramControl) return DashboardElement.Graph;
        else if (baseDashboardElement is SingleValueDisplayControl) return DashboardElement.SimpleValue;
        else if (baseDashboardElement is ToggleSwitchControl) return DashboardElement.ToggleSwitch;
        else if (baseDashboardElement is ValueChangesListControl) return DashboardElement.ValueChangesList;
        else if (baseDashboardElement is ValueGaugeControl) return DashboardElement.CircularGauge;
        else return DashboardElement.Invalid;
    }

    /// <summary>
    /// Returns null for Invalid or any unhandled type, so callers must skip null results. Only the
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
        return dashboardElementData.Type switch
        {
            DashboardElement.Annotation => new AnnotationControl(notificationService, messenger, dashboardElementData, readOnly),
            DashboardElement.PieGauge => new PieChartControl(notificationService, messenger, dashboardElementData),
            DashboardElement.PortionsGauge => new PortionsGaugeControl(notificationService, messenger, dashboardElementData),
            DashboardElement.Graph => new SimpleDiagramControl(notificationService, websocketSender, messenger, dashboardElementData),
            DashboardElement.SimpleValue => new SingleValueDisplayControl(notificationService, messenger, dashboardElementData),
            DashboardElement.ToggleSwitch => new ToggleSwitchControl(notificationService, messenger, dashboardElementData),
            DashboardElement.ValueChangesList => new ValueChangesListControl(notificationService, websocketSender, messenger, dashboardElementData),
            DashboardElement.CircularGauge => new ValueGaugeControl(notificationService, messenger, dashboardElementData),
            DashboardElement.Invalid => null,
            _ => null
        };
    }
}
