/*
 * Reuses the shared notification detail view model unchanged, handing the injected communication
 * service to the base constructor.
 */
using SiMon_Common.Interfaces.Services;
using SiMon_Common.ViewModels;

namespace IxvaNor.Library.ViewModels;

    public class NotificationDetailViewModel : BaseNotificationDetailViewModel
    {
        public NotificationDetailViewModel(ICommunicationService communicationService)
            : base(communicationService) { }
    }
