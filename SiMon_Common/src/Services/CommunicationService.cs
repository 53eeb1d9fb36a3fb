/*
 * Stores the four communication services given to its constructor and exposes them unchanged
 * through read-only properties, so a consumer can take one object instead of four.
 */
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Services.Notifications;

namespace SiMon_Common.Services;

/// <summary>
/// Bundles the dialog, notification, activity log and messenger services of an application.
/// </summary>
public class CommunicationService : ICommunicationService
{
    public CommunicationService(ISimonDialogService dialogs, INotificationManagerService notifications, IActivityLogService activityLog, IMessenger messenger)
    {
        Dialogs = dialogs;
        Notifications = notifications;
        ActivityLog = activityLog;
        Messenger = messenger;
    }

    /// <summary>
    /// Typed as the base dialog interface, although the constructor requires an
    /// ISimonDialogService.
    /// </summary>
    public IBasicDialogService Dialogs { get; }
    public INotificationManagerService Notifications { get; }
    public IActivityLogService ActivityLog { get; }
    public IMessenger Messenger { get; }
}
