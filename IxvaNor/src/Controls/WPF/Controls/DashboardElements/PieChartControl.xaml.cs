/*
 * Draws the dashboard pie chart, where each configured data point becomes a ScottPlot pie slice
 * sized by its last value. Regenerate rebuilds the whole plot on the dispatcher. The mouse enter
 * and leave handlers only flip the hover state, explode the slices and swap the label and legend
 * texts of the existing pie. Because _IsHighlighted is shared with Regenerate, a rebuild that runs
 * during hover produces the same swapped layout.
 */
using System.Windows.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.Plottables;
using SiMon_Classes;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.ViewModels.Base;
using SiMon_Common.Services.Notifications;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for PieChartControl.xaml
    /// </summary>
    public partial class PieChartControl : IPieChartElement
    {
        #region [Variables]

        private readonly ScottPlot.WPF.WpfPlot _WpfPlot;
        /// <summary>
        /// Null until the first Regenerate, which replaces it on every rebuild.
        /// </summary>
        private Pie _Pie;
        /// <summary>
        /// Hover state that Regenerate reads to decide which text goes on the slice label and which
        /// goes in the legend.
        /// </summary>
        private bool _IsHighlighted = false;
        #endregion

        #region [Constructor]

        public PieChartControl(
            INotificationManagerService notificationService,
            IMessenger messenger) {
            InitializeComponent();

            var plot = DashControlViewModel.CreatePlotForDashboardElements();
            plot.MouseEnter += WpfPlot_MouseEnter;
            plot.MouseLeave += WpfPlot_MouseLeave;
            _WpfPlot = plot;
            ContentControl.Content = _WpfPlot;

            NotificationService = notificationService;
            Messenger = messenger;
            ElementWidth = 2;
            ElementHeight = 2;
        }

        public PieChartControl(
            INotificationManagerService notificationService,
            IMessenger messenger,
            IDashboardElementData baseData) : this(notificationService, messenger) {
            ElementWidth = baseData.ElementWidth;
            ElementHeight = baseData.ElementHeight;
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;
            SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            // Each copied config also gets the ValueChanged handler attached, so value updates of
            // that data point reach this element.
            foreach (var dataKonfig in baseData.DataKonfigs) {
                DataKonfigs.Add(dataKonfig);
                dataKonfig.ValueChanged += ValueChanged;
            }
        }
        #endregion

        #region [Public Methods]
        public override void ShowHighlight() => HighlightingBorder.Visibility = System.Windows.Visibility.Visible;
        public override void HideHighlight() => HighlightingBorder.Visibility = System.Windows.Visibility.Collapsed;
        /// <summary>
        /// Highlight and RemoveHighlight only vary the border's opacity between 0.9 and 0.6;
        /// visibility is handled by the two methods above.
        /// </summary>
        protected override void Highlight() => HighlightingBorder.Opacity = 0.9;
        protected override void RemoveHighlight() => HighlightingBorder.Opacity = 0.6;
        public override async Task Regenerate() {
            try {
                await Dispatcher.InvokeAsync(() =>
                {
                    _WpfPlot.Plot.Clear();

                    // With no data points, a fixed 10/60/30 placeholder pie with an "Empty"
                    // annotation is drawn, so the element never stays blank.
                    if (DataKonfigs.IsNullOrEmpty()) {
                        _Pie = _WpfPlot.Plot.Add.Pie([10, 60, 30]);
                        DashControlViewModelBase.AddAnnotationToPlot(_WpfPlot.Plot, "Empty");
                    }
                    else {
                        var colors = new ScottPlot.Palettes.Microcharts();
                        var slices = new List<PieSlice>();

                        for (int i = 0; i < DataKonfigs.Count; ++i) {
                            var dataKonfig = DataKonfigs[i];
                            // double.Parse throws on a non-numeric LastValue; that aborts the
                            // whole rebuild, and the catch below reports it.
                            double dValue = double.Parse(dataKonfig.LastValue);

                            // The slice uses the magnitude because a pie cannot draw negative
                            // parts, while the text keeps the sign: -12.345 with unit kW gives a
                            // 12.345 slice labelled "-12.35 kW".
                            var pieSlice = new PieSlice(Math.Abs(dValue), colors.GetColor(i));

                            SNameToDescriptionMapper.TryGetValue(dataKonfig.sName, out string? datapointDescription);
                            datapointDescription ??= dataKonfig.sName;

                            // When not hovered, the label shows the formatted value and the legend
                            // shows the description; when hovered, the two are swapped, matching
                            // what the mouse handlers do.
                            string sText = _IsHighlighted ? datapointDescription
                                : $"{dValue:0.00} {dataKonfig.Einheit}";

                            pieSlice.LegendText = _IsHighlighted ? $"{dValue:0.00} {dataKonfig.Einheit}"
                                : datapointDescription;
                            ApplyCustomStyle(pieSlice, sText);

                            slices.Add(pieSlice);
                        }

                        _Pie = _WpfPlot.Plot.Add.Pie(slices);
                        _Pie.ExplodeFraction = _IsHighlighted ? .1 : 0;
                    }

                    _Pie.LineStyle.Width = 0;
                    _Pie.SliceLabelDistance = .5;

                    // Fixed square limits around the origin, not autoscaling, so every
                    // regeneration frames the pie the same way.
                    _WpfPlot.Plot.Axes.SetLimits(-1.1, 1.1, -1.1, 1.1);
                    _WpfPlot.Refresh();
                });
            }
            catch(Exception ex) {
                // Parse and plotting errors end as a headerless notification.
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }
        #endregion


        #region [Private Methods]

        private async void WpfPlot_MouseEnter(object sender, MouseEventArgs e) {
            await Dispatcher.InvokeAsync(() => {
                // Set before the null check, so a Regenerate that runs while the mouse is inside
                // already builds hover texts even if no pie exists yet.
                _IsHighlighted = true;

                if (_Pie is null)
                    return;

                _Pie.ExplodeFraction = .1;

                // Swapping the two texts is its own inverse, so the leave handler restores the
                // original layout by doing the same swap.
                foreach (var slice in _Pie.Slices) {
                    var labelText = slice.LabelText;
                    slice.LabelText = slice.LegendText;
                    slice.LegendText = labelText;
                }

                _WpfPlot.Refresh();
            });
        }

        private async void WpfPlot_MouseLeave(object sender, MouseEventArgs e) {
            await Dispatcher.InvokeAsync(() => {
                _IsHighlighted = false;

                if (_Pie is null)
                    return;

                _Pie.ExplodeFraction = 0;

                foreach (var slice in _Pie.Slices) {
                    var labelText = slice.LabelText;
                    slice.LabelText = slice.LegendText;
                    slice.LegendText = labelText;
                }

                _WpfPlot.Refresh();
            });
        }

        /// <summary>
        /// Common label look for every slice: bold text in a rounded, bordered box placed at the
        /// bottom-center.
        /// </summary>
        private static void ApplyCustomStyle(PieSlice slice, string labelText) {
            slice.Label = labelText;
            slice.LabelAlignment = ScottPlot.Alignment.LowerCenter;
            slice.LabelPixelPadding = new PixelPadding(3, 3, 1, 3);
            slice.LabelBold = true;
            slice.LabelFontColor = ScottPlot.Color.FromHex("#95b8bf");
            slice.LabelBackgroundColor = ScottPlot.Color.FromHex("#131519");
            slice.LabelBorderRadius = 5;
            slice.LabelBorderColor = ScottPlot.Color.FromHex("#95b8bf");
        }

        #endregion
    }
}
