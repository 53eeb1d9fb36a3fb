/*
 * Describes a dashboard tile that can be placed, resized and highlighted and switched into edit
 * mode. It holds an observable list of clsDataKonfig entries that can be added, removed through a
 * method or a command, and rebuilt with Regenerate. A messenger and a notification service are
 * supplied from outside. It raises events when dragging finishes and when the tile is resized, and
 * it can leave its parent and release its resources through Cleanup.
 */
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Events.Handler;
using System.Collections.ObjectModel;

namespace IxvaNor.Library.Interfaces
{
    public interface IDashboardElement
    {
        bool AllowResize { get; set; }
        ObservableCollection<clsDataKonfig> DataKonfigs { get; }
        int ElementHeight { get; set; }
        int ElementWidth { get; set; }
        int HorizontalPosition { get; set; }
        bool IsEditMode { get; set; }
        int MaxElementHeight { get; set; }
        int MaxElementWidth { get; set; }
        IMessenger Messenger { get; set; }
        int MinElementHeight { get; set; }
        int MinElementWidth { get; set; }
        INotificationManagerService NotificationService { get; set; }
        IAsyncRelayCommand<clsDataKonfig> RemoveDataKonfigCommand { get; }
        Dictionary<string, string> SNameToDescriptionMapper { get; set; }
        string Text { get; set; }
        int VerticalPosition { get; set; }

        event EventHandler DragginElementFinished;
        event ResizedHandler Resized;

        /// <summary>
        /// The description is optional and defaults to null, so callers may add an entry with only
        /// the clsDataKonfig.
        /// </summary>
        Task AddDataKonfig(clsDataKonfig dk, string description = null);
        void Cleanup();
        bool HasParent();
        void HideHighlight();
        Task Regenerate();
        Task RemoveDataKonfig(clsDataKonfig dk);
        void RemoveFromParent();
        void ShowHighlight();
    }
}
