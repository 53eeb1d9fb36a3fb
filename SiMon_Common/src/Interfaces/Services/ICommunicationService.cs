using CommunityToolkit.Mvvm.Messaging;
using SiMon_Common.Services;
using SiMon_Common.Services.Notifications;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Single entry point bundling dialogs, notifications, activity log and messenger.
/// </summary>
public interface ICommunicationService
{
    /// <summary>
    /// Manages the dialog message communication between viewmodel and users (in the view).
    /// </summary>
    IBasicDialogService Dialogs { get; }

    /// <summary>
    /// Manages notification message communication between viewmodel and users (in the view).
    /// </summary>
    INotificationManagerService Notifications { get; }

    /// <summary>
    /// Manages activity log communication between viewmodel and users (in the view).
    /// </summary>
    IActivityLogService ActivityLog { get; }

    /// <summary>
    /// Manages important, event-based communication between viewmodel and users (in the view).
    /// </summary>
    IMessenger Messenger { get; }
}
