using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Services.Notifications;

namespace SiMon_Common.ViewModels;

/// <summary>
/// Shows the details of the notification whose details the user asked for.
/// </summary>
public abstract partial class BaseNotificationDetailViewModel : BaseViewModel
{
    protected ICommunicationService CommunicationService { get; }

    [ObservableProperty]
    private NotificationDetails? _Details;

    protected BaseNotificationDetailViewModel(ICommunicationService communicationService)
        : base(communicationService.Messenger)
    {
        CommunicationService = communicationService;
    }
}
