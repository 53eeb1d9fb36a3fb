namespace SiMon_Common.Services.Notifications;

public enum NotificationType
{
    Information,
    Success,
    Warning,
    Error,
    Question
}

/// <summary>
/// The answer to a question notification. Yes, No and Cancelled name the same answers as First,
/// Second and Cancel.
/// </summary>
public enum QuestionNotificationResult
{
    First,
    Second,
    Cancel,
    Yes = First,
    No = Second,
    Cancelled = Cancel
}

/// <summary>
/// The details shown when the user opens a notification's details.
/// </summary>
public record NotificationDetails(string Title, string Text);

/// <summary>
/// How a notification is shown; null arguments give the defaults.
/// </summary>
public class NotificationArgs
{
    public bool HasHeader { get; init; } = true;
    public bool CanBeHiddenBySelecting { get; init; } = true;
    public NotificationDetails? Details { get; init; }
}

public class TextNotificationArgs : NotificationArgs
{
    /// <summary>
    /// A text-only notification: the message is shown without a header.
    /// </summary>
    public static TextNotificationArgs Headerless { get; } = new() { HasHeader = false };
}
