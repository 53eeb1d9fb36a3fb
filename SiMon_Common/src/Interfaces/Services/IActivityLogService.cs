using SiMon_Classes;
using System;
using System.Collections.ObjectModel;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Holds the activity log shown to the user; items are appended to the end.
/// </summary>
public interface IActivityLogService
{
    /// <summary>
    /// An observable collection of the current activity log items.
    /// </summary>
    ObservableCollection<clsDateString> ActivityLogItems { get; }

    /// <summary>
    /// Adds the given activity message to the end of the activity log.
    /// </summary>
    void AddToActivityLog(string activityMessage, MessagePriority priority, DateTime? timestamp, bool refreshView = true);

    /// <summary>
    /// Adds the given activity message to the end of the activity log and sets the
    /// current timestamp.
    /// </summary>
    void AddToActivityLog(string activityMessage, MessagePriority priority = MessagePriority.None, bool refreshView = true);

    /// <summary>
    /// Adds the given clsDateString item to the end of the activity log.
    /// </summary>
    void AddToActivityLog(clsDateString activityItem, bool refreshView = true);
}
