using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Common.ViewModels;

namespace SiMon_Common.Services.Notifications;

/// <summary>
/// Keeps the shown notifications until they are hidden and opens a notification's details in a
/// <typeparamref name="TDetailVM"/>.
/// </summary>
public partial class NotificationManagerService<TDetailVM> : ObservableObject, INotificationManagerService
    where TDetailVM : BaseNotificationDetailViewModel
{
    private readonly IServiceProvider _Provider;

    public ObservableCollection<Notification> Notifications { get; } = [];

    /// <summary>
    /// The view model showing the details the user opened last (null until then).
    /// </summary>
    [ObservableProperty]
    private TDetailVM? _DetailViewModel;

    public NotificationManagerService(IServiceProvider provider)
    {
        _Provider = provider;
    }

    public Notification ShowInformation(string header, string message, NotificationArgs? args = null)
        => Show(new Notification(), NotificationType.Information, header, message, args);

    public Notification ShowSuccess(string header, string message, NotificationArgs? args = null)
        => Show(new Notification(), NotificationType.Success, header, message, args);

    public Notification ShowWarning(string header, string message, NotificationArgs? args = null)
        => Show(new Notification(), NotificationType.Warning, header, message, args);

    public Notification ShowError(string header, string message, NotificationArgs? args = null)
        => Show(new Notification(), NotificationType.Error, header, message, args);

    public QuestionNotification ShowYesNoCancel(string header, string message, NotificationArgs? args = null)
        => Show(new QuestionNotification(), NotificationType.Question, header, message, args);

    private T Show<T>(T notification, NotificationType type, string header, string message, NotificationArgs? args)
        where T : Notification
    {
        args ??= new NotificationArgs();
        notification.Header = header;
        notification.Message = message;
        notification.HasHeader = args.HasHeader;
        // A question keeps its own setting, so selecting it never hides it unanswered.
        if (notification is not QuestionNotification)
            notification.CanBeHiddenBySelecting = args.CanBeHiddenBySelecting;
        notification.SetNotificationType(type);
        if (args.Details is not null)
            notification.SetDetails(args.Details);

        notification.StartHiding += (_, _) =>
        {
            notification.HidingHasStarted = true;
            notification.HideNotification();
        };
        notification.Hiding += (_, _) =>
        {
            notification.IsHidden = true;
            Notifications.Remove(notification);
        };
        notification.DetailsRequest += (_, _) =>
        {
            var detailViewModel = _Provider.GetRequiredService<TDetailVM>();
            detailViewModel.Details = notification.Details;
            DetailViewModel = detailViewModel;
        };

        Notifications.Add(notification);
        return notification;
    }
}

public static class NotificationServiceCollectionExtensions
{
    /// <summary>
    /// Registers the notification manager as the INotificationManagerService singleton; details are
    /// shown in <typeparamref name="TDetailVM"/>, resolved from the provider.
    /// </summary>
    public static IServiceCollection AddNotificationManager<TDetailVM>(this IServiceCollection services)
        where TDetailVM : BaseNotificationDetailViewModel
    {
        return services.AddSingleton<INotificationManagerService, NotificationManagerService<TDetailVM>>();
    }
}
