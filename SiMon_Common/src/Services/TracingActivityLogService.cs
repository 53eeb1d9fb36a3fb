/*
 * Keeps an in-memory activity log as an observable collection that bound views can watch. The two
 * message overloads build a clsDateString, using the current local time or a given timestamp, and
 * pass it to the item overload. Only the item overload adds to the collection; the refreshView
 * argument is passed along but never read.
 */
using SiMon_Common.Interfaces.Services;
using System.Collections.ObjectModel;
using SiMon_Classes;
using System;

namespace SiMon_Common.Services {
    public class TracingActivityLogService : IActivityLogService {
        /// <summary>
        /// The collection is created once and keeps every added item.
        /// </summary>
        public ObservableCollection<clsDateString> ActivityLogItems { get; } = new ObservableCollection<clsDateString>();

        public void AddToActivityLog(string activityMessage, MessagePriority priority = MessagePriority.info, bool refreshView = true) {
            AddToActivityLog(new clsDateString(activityMessage, DateTime.Now, priority), refreshView);
        }

        public void AddToActivityLog(clsDateString activityItem, bool refreshView = true) {
            ActivityLogItems.Add(activityItem);
        }

        public void AddToActivityLog(string activityMessage, MessagePriority priority, DateTime? timestamp, bool refreshView = true) {
            AddToActivityLog(new clsDateString(activityMessage, timestamp, priority), refreshView);
        }
    }
}
