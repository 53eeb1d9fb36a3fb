/*
 * Draws the dashboard portions gauge, passing the last values of all configured data points
 * together as portions of one radial percentage gauge, labelled by their descriptions. Regenerate
 * clears and redraws the plot on the dispatcher, applying a size-dependent margin and a one-time
 * zoom. Hovering only toggles the legend's visibility.
 */
using System.Linq;
using System.Windows.Input;
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.ViewModels.Base;
using SiMon_Common.Services.Notifications;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for PortionsGaugeControl.xaml
    /// </summary>
    public partial class PortionsGaugeControl : IPortionsGaugeElement
    {
        #region [Variables]

        private readonly ScottPlot.WPF.WpfPlot _WpfPlot;
        /// <summary>
        /// Becomes true after the first Regenerate.
        /// </summary>
        private bool _InitDone = false;
        #endregion

        #region [Constructor]

        public PortionsGaugeControl(
            INotificationManagerService notificationService,
            IMessenger messenger) {
            InitializeComponent();

            var plot = DashControlViewModel.CreatePlotForDashboardElements();
            ScottPlotControlViewModelBase.ResetLegendToDefaultForGauge(plot);
            plot.MouseEnter += WpfPlot_MouseEnter;
            plot.MouseLeave += WpfPlot_MouseLeave;
            _WpfPlot = plot;
            ContentControl.Content = _WpfPlot;

            NotificationService = notificationService;
            Messenger = messenger;
            // The default size is 2 wide by 1 high, with width at least 2 and height at most 2.
            ElementWidth = 2;
            MinElementWidth = 2;
            ElementHeight = 1;
            MaxElementHeight = 2;
        }

        public PortionsGaugeControl(
            INotificationManagerService notificationService,
            IMessenger messenger,
            IDashboardElementData baseData) : this(notificationService, messenger) {
            // The stored layout and mapper overwrite the defaults set by the chained constructor,
            // and each copied config gets the ValueChanged handler attached.
            ElementWidth = baseData.ElementWidth;
            ElementHeight = baseData.ElementHeight;
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;
            SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            foreach (var dataKonfig in baseData.DataKonfigs) {
                DataKonfigs.Add(dataKonfig);
                dataKonfig.ValueChanged += ValueChanged;
            }
        }
        #endregion

        #region [Public Methods]
        public override void ShowHighlight() => HighlightingBorder.Visibility = System.Windows.Visibility.Visible;
        public override void HideHighlight() => HighlightingBorder.Visibility = System.Windows.Visibility.Collapsed;
        protected override void Highlight() => HighlightingBorder.Opacity = 0.9;
        protected override void RemoveHighlight() => HighlightingBorder.Opacity = 0.6;

        public override async Task Regenerate() {
            try {
                await Dispatcher.InvokeAsync(() =>
                {
                    // The negative bottom margin lets the plot extend below the element's lower
                    // edge. It is reset first on each call, so only the 3 wide by 2 high size gets
                    // the larger -125 overhang.
                    ContentControl.Margin = new(0, 0, 0, -70);
                    if (ElementHeight == 2 && ElementWidth == 3)
                        ContentControl.Margin = new(0, 0, 0, -125);

                    _WpfPlot.Plot.Clear();

                    // Without data points, a 10/60/30 placeholder gauge with empty labels and an
                    // "Empty" annotation is shown.
                    if (DataKonfigs.IsNullOrEmpty()) {
                        DashControlViewModelBase.AddSingleRadialGaugePercentage(_WpfPlot.Plot, [
                            (10, ""),
                            (60, ""),
                            (30, "")
                        ]);

                        DashControlViewModelBase.AddAnnotationToPlot(_WpfPlot.Plot, "Empty");
                    }
                    else {
                        // Each data point becomes a (value, description) pair, with the
                        // description falling back to sName when the mapper has no entry. A
                        // non-numeric LastValue makes double.Parse throw, and the catch reports
                        // it.
                        var gaugeData = DataKonfigs.Select(x => {
                            SNameToDescriptionMapper.TryGetValue(x.sName, out string? datapointDescription);
                            datapointDescription ??= x.sName;
                            return (double.Parse(x.LastValue), datapointDescription);
                        }).ToList();

                        DashControlViewModelBase.AddSingleRadialGaugePercentage(_WpfPlot.Plot, gaugeData);
                        DashControlViewModelBase.AddAnnotationToPlot(_WpfPlot.Plot, "%");
                    }

                    // ZoomIn runs only on the first regeneration, so later rebuilds do not keep
                    // zooming further in.
                    if (!_InitDone)
                        _WpfPlot.Plot.Axes.ZoomIn(8.5, 8.5);
                    _InitDone = true;

                    _WpfPlot.Refresh();
                });
            }
            catch (Exception ex) {
                // Errors from parsing or drawing end as a headerless notification rather than an
                // exception to the caller.
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }
        #endregion

        #region [Private Methods]

        private async void WpfPlot_MouseEnter(object sender, MouseEventArgs e) {
            await Dispatcher.InvokeAsync(() => {
                // The legend stays hidden except while the mouse is over the plot.
                _WpfPlot.Plot.Legend.IsVisible = true;
                _WpfPlot.Refresh();
            });
        }

        private async void WpfPlot_MouseLeave(object sender, MouseEventArgs e) {
            await Dispatcher.InvokeAsync(() => {
                _WpfPlot.Plot.Legend.IsVisible = false;
                _WpfPlot.Refresh();
            });
        }
        #endregion
    }
}
