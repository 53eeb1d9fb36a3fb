using System.Collections.ObjectModel;

namespace SiMon_Common.Services.Notifications;

/// <summary>
/// Shows notifications to the user and keeps those currently shown.
/// </summary>
public interface INotificationManagerService
{
    ObservableCollection<Notification> Notifications { get; }

    Notification ShowInformation(string header, string message, NotificationArgs? args = null);
    Notification ShowSuccess(string header, string message, NotificationArgs? args = null);
    Notification ShowWarning(string header, string message, NotificationArgs? args = null);
    Notification ShowError(string header, string message, NotificationArgs? args = null);

    /// <summary>
    /// Shows a yes/no/cancel question; WaitForSelection on the result returns the user's answer.
    /// </summary>
    QuestionNotification ShowYesNoCancel(string header, string message, NotificationArgs? args = null);
}
