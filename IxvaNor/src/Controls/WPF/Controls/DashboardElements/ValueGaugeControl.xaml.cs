/*
 * Draws the current values of all DataKonfigs as a radial gauge in a ScottPlot WpfPlot. The
 * constructor creates that plot and places it into ContentControl, and the plot shows its legend
 * only while the mouse is over it. Regenerate sets the content margin on the Dispatcher and clears
 * the plot. It then adds either a placeholder gauge annotated "Empty" or the parsed LastValue of
 * every entry with its description, and refreshes. _InitDone limits the white-space zoom to the
 * first draw. Any exception, such as a LastValue that is not a number, is shown through
 * NotificationService.
 */
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using ScottPlot.WPF;
using SiMon_Classes;
using SiMon_Common.Services.Notifications;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.ViewModels.Base;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for ValueGaugeControl.xaml
    /// </summary>
    public partial class ValueGaugeControl : BaseDashboardElement, IValueGaugeElement
    {
        /// <summary>
        /// Created in code and kept for the control's lifetime; every Regenerate clears and refills
        /// its Plot.
        /// </summary>
        readonly private WpfPlot _WpfPlot;
        /// <summary>
        /// False until the first Regenerate has applied the zoom.
        /// </summary>
        private bool _InitDone = false;

        public ValueGaugeControl(INotificationManagerService notificationService, CommunityToolkit.Mvvm.Messaging.IMessenger messenger)
        {
            InitializeComponent();
            var wpfPlot = DashControlViewModel.CreatePlotForDashboardElements();
            ScottPlotControlViewModelBase.ResetLegendToDefaultForGauge(wpfPlot);
            // Legend visibility follows the mouse through these two handlers.
            wpfPlot.MouseEnter += WpfPlot_MouseEnter;
            wpfPlot.MouseLeave += WpfPlot_MouseLeave;
            _WpfPlot = wpfPlot;
            ContentControl.Content = _WpfPlot;
            NotificationService = notificationService;
            Messenger = messenger;
            // Default size is 2 wide and 1 high, with MinElementWidth 2 and MaxElementHeight 2.
            ElementWidth = 2;
            MinElementWidth = 2;
            ElementHeight = 1;
            MaxElementHeight = 2;
        }

        public ValueGaugeControl(INotificationManagerService notificationService, CommunityToolkit.Mvvm.Messaging.IMessenger messenger, IDashboardElementData baseData) : this(notificationService, messenger)
        {
            // The saved size replaces the defaults.
            this.ElementWidth = baseData.ElementWidth;
            this.ElementHeight = baseData.ElementHeight;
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
                await Dispatcher.InvokeAsync(() =>
                {
                    // The negative bottom margin lets the plot extend below the element: 70
                    // normally, and 125 for the 3 wide, 2 high size.
                    ContentControl.Margin = new Thickness(0, 0, 0, -70);

                    if (ElementHeight == 2 && ElementWidth == 3)
                        ContentControl.Margin = new Thickness(0, 0, 0, -125);
                });

                // Removes everything drawn before, so each call builds the gauge from scratch.
                _WpfPlot.Plot.Clear();
                if (DataKonfigs.IsNullOrEmpty())
                {
                    // The placeholder uses fixed values with empty legend texts.
                    DashControlViewModelBase.AddSingleRadialGauge(_WpfPlot.Plot,
                                        new List<double>() { 100, 66.6, 4 },
                                        new List<string>() { "", "", "" });
                    DashControlViewModelBase.AddAnnotationToPlot(_WpfPlot.Plot, "Empty");

                }
                else
                {
                    // values and legendTexts are taken in the same DataKonfigs order, so index i
                    // of each belongs to the same entry. One LastValue that fails to parse aborts
                    // the whole redraw.
                    var values = DataKonfigs.Select(x => double.Parse(x.LastValue)).ToList();
                    var legendTexts = DataKonfigs.Select(x =>
                    {
                        SNameToDescriptionMapper.TryGetValue(x.sName, out string? description);
                        if (description is null)
                            description = x.sName;
                        return description;
                    }).ToList();

                    DashControlViewModelBase.AddSingleRadialGauge(_WpfPlot.Plot,
                        values,
                        legendTexts);
                }


                // The zoom is applied only on the first Regenerate. _InitDone is set afterwards
                // even when the placeholder was drawn.
                if (!_InitDone) //reduce white space
                    _WpfPlot.Plot.Axes.ZoomIn(8.5, 8.5);
                _InitDone = true;

                _WpfPlot.Refresh();
                await Task.CompletedTask;
            }
            catch (Exception ex)
            {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }

        /// <summary>
        /// Each mouse handler marshals to the Dispatcher, changes only the legend visibility and
        /// refreshes so the change shows at once.
        /// </summary>
        private async void WpfPlot_MouseEnter(object sender, MouseEventArgs e)
        {
            await Dispatcher.InvokeAsync(() =>
            {
                _WpfPlot.Plot.Legend.IsVisible = true;

                _WpfPlot.Refresh();
            });
        }
        private async void WpfPlot_MouseLeave(object sender, MouseEventArgs e)
        {
            await Dispatcher.InvokeAsync(() =>
            {
                _WpfPlot.Plot.Legend.IsVisible = false;
                _WpfPlot.Refresh();
            });
        }

        #endregion IDashboardElement
    }
}
