/*
 * Shows the last entry of DataKonfigs as an on/off toggle with a description text. A value that
 * IsZero accepts unchecks OnOffToggleButton, and any other value checks it. Construction mirrors
 * the other dashboard elements: a fixed 1x1, non-resizable size, plus, with baseData, position,
 * mapper and ValueChanged subscriptions for every entry. Regenerate reads and parses the value on
 * the calling thread and only moves the toggle and description updates onto the Dispatcher.
 * Exceptions are reported through NotificationService.
 */
using Microsoft.Extensions.DependencyInjection;
using SiMon_Common.Extensions;
using SiMon_Common.Services.Notifications;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.ViewModels.Base;
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for ToggleSwitchControl.xaml
    /// </summary>
    public partial class ToggleSwitchControl : BaseDashboardElement, IToggleSwitchElement
    {
        public ToggleSwitchControl(INotificationManagerService notificationService, 
            CommunityToolkit.Mvvm.Messaging.IMessenger messenger)
        {
            InitializeComponent();
            NotificationService = notificationService;
            Messenger = messenger;
            ElementWidth = 1;
            ElementHeight = 1;
            AllowResize = false;
        }

        public ToggleSwitchControl(INotificationManagerService notificationService, 
            CommunityToolkit.Mvvm.Messaging.IMessenger messenger, IDashboardElementData baseData)
            : this(notificationService, messenger)
        {
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;

            this.SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            foreach (var dk in baseData.DataKonfigs)
            {
                this.DataKonfigs.Add(dk);
                dk.ValueChanged += ValueChanged;
            }
        }

        public override void ShowHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Visible;
        }
        public override void HideHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Hidden;
        }
        protected override void Highlight()
        {
            HighlightingBorder.Opacity = 0.9;
        }
        protected override void RemoveHighlight()
        {
            HighlightingBorder.Opacity = 0.6;
        }

        #region IDashboardElement

        public override async Task Regenerate()
        {
            try
            {
                // With no entries only the description changes; the toggle keeps its previous
                // state.
                if (DataKonfigs.Count < 1)
                {
                    DescriptionTextBlock.Text = $"No dk";
                    return;
                }

                // Only the last entry is shown, even when several were added. The null check
                // covers a null element in the list.
                var dkToDisplay = DataKonfigs.LastOrDefault();
                if (dkToDisplay is null)
                    return;
                var valueString = dkToDisplay.LastValue;
                // double.Parse throws on a LastValue that is not a number. That ends in the catch
                // below and leaves both the toggle and the description unchanged.
                var value = double.Parse(valueString);
                // Falls back to the raw sName when the mapper has no description.
                SNameToDescriptionMapper.TryGetValue(dkToDisplay.sName, out string? description);
                if (description is null)
                    description = dkToDisplay.sName;

                await Dispatcher.InvokeAsync(() =>
                {
                    // Whatever IsZero accepts as zero unchecks the toggle; every other parsed
                    // value checks it.
                    if (value.IsZero())
                        OnOffToggleButton.IsChecked = false;
                    else
                        OnOffToggleButton.IsChecked = true;

                    DescriptionTextBlock.Text = description;
                });
            }
            catch (Exception ex)
            {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }
        #endregion IDashboardElement
    }
}
