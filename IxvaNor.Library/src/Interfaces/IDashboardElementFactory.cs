/*
 * Converts between live dashboard elements and their data form. It reads an element's data and
 * kind from the element, and it builds an element from data together with the services that
 * element needs, optionally as read-only.
 */
using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;

namespace IxvaNor.Library.Interfaces
{
    public interface IDashboardElementFactory
    {
        #region Public Methods

        BaseDashboardElementData GetDashboardElementDataFromElement(IDashboardElement dashboardElement);

        DashboardElement GetDashboardElementsEnumFromType(IDashboardElement baseDashboardElement);

        IDashboardElement InitializeDashboardElement(INotificationManagerService notificationService, IWebsocketSender websocketSender, IMessenger messenger, IDashboardElementData dashboardElementData, bool readOnly = false);

        #endregion Public Methods
    }
}
