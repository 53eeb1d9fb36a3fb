/*
 * Shows one entry of DataKonfigs at a time as label, value and Einheit text, with left and right
 * buttons that step _Index through the list and wrap at both ends. The first constructor fixes a
 * 1x1, non-resizable size. The constructor taking baseData then copies position and
 * SNameToDescriptionMapper, adds every entry and subscribes ValueChanged to each. Regenerate makes
 * all control updates inside a Dispatcher call and reports any exception through
 * NotificationService instead of rethrowing it. The highlight overrides show, hide or dim
 * HighlightingBorder.
 */
using Microsoft.Extensions.DependencyInjection;
using SiMon_Common.Services.Notifications;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Library.Interfaces;
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for SingleValueDisplayControl.xaml
    /// </summary>
    public partial class SingleValueDisplayControl : BaseDashboardElement, ISingleValueDisplayElement
    {
        /// <summary>
        /// Position in DataKonfigs of the entry on display. The buttons keep it between 0 and Count
        /// - 1, and Regenerate leaves the text unchanged when it falls outside that range.
        /// </summary>
        private int _Index = 0;

        public SingleValueDisplayControl(INotificationManagerService notificationService, 
            CommunityToolkit.Mvvm.Messaging.IMessenger messenger)
        {
            InitializeComponent();
            NotificationService = notificationService;
            Messenger = messenger;
            ElementWidth = 1;
            ElementHeight = 1;
            AllowResize = false;
        }

        public SingleValueDisplayControl(INotificationManagerService notificationService, CommunityToolkit.Mvvm.Messaging.IMessenger messenger, IDashboardElementData baseData) 
            : this(notificationService, messenger)
        {
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;

            this.SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            foreach (var dk in baseData.DataKonfigs)
            {
                this.DataKonfigs.Add(dk);
                // Subscribing routes each entry's change notifications to this control's
                // ValueChanged handler.
                dk.ValueChanged += ValueChanged;
            }
        }

        private async void RightButton_Click(object sender, RoutedEventArgs e)
        {
            // Wraps forward: with three entries, _Index 2 becomes 3, which is not below Count, so
            // it goes back to 0.
            _Index++;
            if (_Index >= DataKonfigs.Count)
                _Index = 0;
            await Regenerate();
        }

        private async void LeftButton_Click(object sender, RoutedEventArgs e)
        {
            // Wraps backward: from 0 it goes to -1 and then to Count - 1, which is 2 for three
            // entries. With an empty list it stays at -1, which Regenerate's empty branch does not
            // read.
            _Index--;

            if (_Index < 0)
                _Index = DataKonfigs.Count - 1;

            await Regenerate();
        }

        public override void ShowHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Visible;
        }
        public override void HideHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Hidden;
        }
        /// <summary>
        /// Highlight and RemoveHighlight only switch opacity between 0.9 and 0.6. ShowHighlight and
        /// HideHighlight decide whether the border is drawn at all, and Hidden still keeps its
        /// layout space.
        /// </summary>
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
                // All control properties are set inside this Dispatcher call, so Regenerate can
                // also be awaited from a non-UI thread.
                await Dispatcher.InvokeAsync(() =>
                {
                    if (DataKonfigs.Count == 0)
                    {
                        LeftButton.Visibility = Visibility.Hidden;
                        RightButton.Visibility = Visibility.Hidden;
                        LabelTextBlock.Text = "No dk";
                        ValueTextBlock.Text = "0.0";
                        UnitTextBlock.Text = "";
                    }
                    else
                    {
                        // Guards against an _Index left past the end, for example after entries
                        // were removed; the previously shown text stays.
                        if (_Index < 0 || _Index >= DataKonfigs.Count)
                            return;

                        // Navigation is only offered when there is more than one entry to step
                        // through.
                        if (DataKonfigs.Count == 1)
                        {
                            LeftButton.Visibility = Visibility.Hidden;
                            RightButton.Visibility = Visibility.Hidden;
                        }
                        else
                        {
                            LeftButton.Visibility = Visibility.Visible;
                            RightButton.Visibility = Visibility.Visible;
                        }

                        var dk = DataKonfigs[_Index];

                        // Falls back to the raw sName when the mapper has no description for it.
                        SNameToDescriptionMapper.TryGetValue(dk.sName, out string? description);
                        if (description is null)
                            description = dk.sName;

                        UnitTextBlock.Text = dk.Einheit;
                        LabelTextBlock.Text = description;
                        ValueTextBlock.Text = dk.LastValue;
                    }
                });
            }
            catch (Exception ex)
            {
                // Errors are shown as a headerless notification; the null-conditional skips this
                // when no service was given.
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }

        #endregion IDashboardElement
    }
}
