using CommunityToolkit.Mvvm.Input;

namespace SiMon_Common.Services.Notifications;

/// <summary>
/// A notification asking a question; it stays until answered, and hiding it unanswered counts as Cancel.
/// </summary>
public partial class QuestionNotification : Notification
{
    private readonly TaskCompletionSource<QuestionNotificationResult> _Selection = new(TaskCreationOptions.RunContinuationsAsynchronously);

    public QuestionNotification()
    {
        CanBeHiddenBySelecting = false;
        Hiding += (_, _) => _Selection.TrySetResult(QuestionNotificationResult.Cancel);
    }

    /// <summary>
    /// Sets the user's answer (only the first counts) and hides the notification.
    /// </summary>
    [RelayCommand]
    public void Select(QuestionNotificationResult result)
    {
        _Selection.TrySetResult(result);
        StartHidingNotification();
    }

    /// <summary>
    /// Blocks until the user has answered and returns the answer.
    /// </summary>
    public QuestionNotificationResult WaitForSelection() => _Selection.Task.GetAwaiter().GetResult();
}
