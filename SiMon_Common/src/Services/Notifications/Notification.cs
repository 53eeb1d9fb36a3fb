/*
 * Holds one notification's displayed state as observable properties and passes user actions on
 * through events. The toolkit generates a public property for each marked field and a command for
 * each marked method, so a view can bind to them. Hiding is split into two events: StartHiding
 * comes from the command and Hiding from HideNotification. Listeners decide what happens next,
 * because this class never sets HidingHasStarted or IsHidden itself.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using SiMon_Logging;
using System;

namespace SiMon_Common.Services.Notifications {
    public partial class Notification : ObservableObject {

        [ObservableProperty]
        private bool canBeHiddenBySelecting = true;

        [ObservableProperty]
        private bool hasHeader = true;

        [ObservableProperty]
        private string header = String.Empty;

        [ObservableProperty]
        private string message = String.Empty;

        [ObservableProperty]
        private DateTime timestamp = DateTime.Now;

        [ObservableProperty]
        private NotificationType notificationType = NotificationType.Information;

        [ObservableProperty]
        private bool hasDetails = false;

        [ObservableProperty]
        private string detailDescription = "Details";

        [ObservableProperty]
        private NotificationDetails? details;

        [ObservableProperty]
        private bool hidingHasStarted = false;

        [ObservableProperty]
        private bool isHidden = false;



        [RelayCommand]
        protected internal void StartHidingNotification() {
            StartHiding?.Invoke(this, EventArgs.Empty);
        }

        [RelayCommand]
        protected internal void ShowDetails() {
            // A details request is ignored until SetDetails has set HasDetails, so an empty
            // details view is never requested.
            if (!HasDetails) return;

            DetailsRequest?.Invoke(this, EventArgs.Empty);
        }

        protected internal void HideNotification() {
            Hiding?.Invoke(this, EventArgs.Empty);            
        }

        protected internal void SetNotificationType(NotificationType notificationType) {
            NotificationType = notificationType;
            return;
        }

        /// <summary>
        /// Sets HasDetails together with the payload, which is what lets ShowDetails raise
        /// DetailsRequest afterwards.
        /// </summary>
        protected internal void SetDetails(NotificationDetails details, string detailDescription = "Details") {
            HasDetails = true;
            Details = details;
            DetailDescription = detailDescription;
        }

        public event EventHandler<EventArgs> StartHiding;
        public event EventHandler<EventArgs> Hiding;
        public event EventHandler<EventArgs> DetailsRequest;

    }
}
