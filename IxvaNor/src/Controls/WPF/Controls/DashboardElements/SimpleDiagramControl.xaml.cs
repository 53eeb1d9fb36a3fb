/*
 * Shows a small time-series diagram in which Regenerate fetches the last day of history for each
 * configured data point and plots it as a SignalXY line. ValueChanged then slides each line's
 * window forward by one point whenever a newer value arrives. _Signals ties each sName to its
 * current X/Y arrays and plot line and is shared by both paths, while _RegenerateLock keeps
 * regenerations from overlapping. Hovering toggles the legend.
 */
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.Plottables;
using SiMon_Classes;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels.Base;
using GalreRio;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements {
    /// <summary>
    /// Interaction logic for SimpleDiagramControl.xaml
    /// </summary>
    public partial class SimpleDiagramControl : ISimpleDiagramElement {
        #region [Variables]

        private readonly ScottPlot.WPF.WpfPlot _WpfPlot;
        private readonly IWebsocketSender _WebsocketSender;
        /// <summary>
        /// Keyed by sName. Points without usable data get an empty placeholder entry, so the count
        /// still matches the config list.
        /// </summary>
        private Dictionary<string, SimpleSignalWrapper> _Signals = [];
        /// <summary>
        /// Allows one Regenerate at a time, so two runs cannot both clear and refill _Signals,
        /// where Dictionary.Add would throw on a duplicate key.
        /// </summary>
        private readonly SemaphoreSlim _RegenerateLock = new(1, 1);
        #endregion

        #region [Constructor]

        public SimpleDiagramControl(
            INotificationManagerService notificationService,
            IWebsocketSender websocketSender,
            IMessenger messenger) {
            InitializeComponent();

            var plot = DashControlViewModel.CreatePlotForSimpleDiagram();
            ScottPlotControlViewModelBase.ResetLegendToDefaultForSmallDiagram(plot);
            plot.MouseEnter += WpfPlot_MouseEnter;
            plot.MouseLeave += WpfPlot_MouseLeave;
            _WpfPlot = plot;
            ContentControl.Content = _WpfPlot;

            _WebsocketSender = websocketSender;
            NotificationService = notificationService;
            Messenger = messenger;
            // The default size is 3 by 2, with width limited to 2..7 and height to at most 4.
            ElementWidth = 3;
            MinElementWidth = 2;
            MaxElementWidth = 7;
            ElementHeight = 2;
            MaxElementHeight = 4;
        }

        public SimpleDiagramControl(
            INotificationManagerService notificationService,
            IWebsocketSender websocketSender,
            IMessenger messenger,
            IDashboardElementData baseData) : this(notificationService, websocketSender, messenger) {
            ElementWidth = baseData.ElementWidth;
            ElementHeight = baseData.ElementHeight;
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;
            SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            // The handler binds to the overridden ValueChanged below, so each value update of
            // these configs slides the diagram window.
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
        /// <summary>
        /// Runs synchronously on the dispatcher and checks every signal, not just the one whose
        /// config raised the event.
        /// </summary>
        protected override void ValueChanged(object sender, PropertyChangedEventArgs e) {
            Dispatcher.Invoke(() => {
                foreach (var signal in _Signals) {
                    var dataKonfig = DataKonfigs.FirstOrDefault(x => x.sName == signal.Key);
                    if (dataKonfig is null || !signal.Value.HasData)
                        continue;

                    double dLastValueTime = dataKonfig.get_lastvalueupdate(true).ToOADate();
                    double[] dXs = signal.Value.Xs;

                    // Only a timestamp newer than the last plotted X extends the line; repeated or
                    // older updates are ignored.
                    if (dLastValueTime <= dXs.Max())
                        continue;

                    double[] dYs = signal.Value.Ys;

                    // The window keeps a fixed length by dropping the oldest point and appending
                    // the new one, so Xs [t1, t2, t3] become [t2, t3, tNew].
                    double[] dNewXs = new double[dXs.Length];
                    double[] dNewYs = new double[dYs.Length];

                    Array.Copy(dXs, 1, dNewXs, 0, dXs.Length - 1);
                    dNewXs[^1] = dLastValueTime;

                    Array.Copy(dYs, 1, dNewYs, 0, dYs.Length - 1);
                    // An unparsable value skips this signal before anything is replaced, leaving
                    // the old line and arrays untouched.
                    if (!double.TryParse(dataKonfig.LastValue, out double dLastValue))
                        continue;
                    dNewYs[^1] = dLastValue;

                    // The SignalXY is rebuilt from the new arrays, reusing the old color and
                    // legend text so only its data changes.
                    _WpfPlot.Plot.Remove(signal.Value.Signal);
                    var newSignal = DashControlViewModelBase.AddSignalXY(_WpfPlot.Plot, dNewXs, dNewYs, signal.Value.Signal.Color);
                    newSignal.LegendText = signal.Value.Signal.LegendText;

                    signal.Value.Signal = newSignal;
                    signal.Value.Xs = dNewXs;
                    signal.Value.Ys = dNewYs;
                }

                _WpfPlot.Plot.Axes.AutoScale();
                _WpfPlot.Refresh();
            });
        }
        public override async Task Regenerate() {
            await _RegenerateLock.WaitAsync();
            try {
                // InvokeAsync with an async Func yields a dispatcher operation wrapping the inner
                // Task. The double await waits until that async body, including all fetches, has
                // finished, so the lock is held for the whole rebuild.
                await await Dispatcher.InvokeAsync(new Func<Task>(async () =>
                {
                    var plot = _WpfPlot.Plot;

                    // Small heights and widths lock the bottom and left axis sizes to fixed
                    // values; larger sizes reset them to automatic sizing.
                    if (ElementHeight < 2)
                        plot.Axes.Bottom.LockSize(4);
                    else
                        plot.Axes.Bottom.ResetSize();

                    if (ElementWidth < 3)
                        plot.Axes.Left.LockSize(1);
                    else
                        plot.Axes.Left.ResetSize();

                    // Refreshed here so layout changes show even when the early return below skips
                    // rebuilding.
                    _WpfPlot.Refresh();

                    // Data is refetched only when the number of signals differs from the number of
                    // configs; a resize alone stops here.
                    if (_Signals.Count == DataKonfigs.Count)
                        return;

                    plot.Clear();
                    _Signals.Clear();

                    if (DataKonfigs.IsNullOrEmpty()) {
                        DashControlViewModelBase.AddAnnotationToPlot(plot, "Empty");
                    }
                    else {
                        foreach (var dataKonfig in DataKonfigs) {
                            var result = await FetchDataForDiagram(dataKonfig);

                            // Empty results or mismatched date/value lengths still record a
                            // placeholder, so the counts match and the next Regenerate does not
                            // refetch. ValueChanged skips such entries through HasData.
                            if (!result.HasData || result.Dates.Length != result.Values.Length) {
                                _Signals.Add(dataKonfig.sName, new());
                                continue;
                            }

                            var signal = DashControlViewModelBase.AddSignalXY(plot, result.Dates, result.Values);
                            SNameToDescriptionMapper.TryGetValue(dataKonfig.sName, out string? datapointDescription);
                            datapointDescription ??= dataKonfig.sName;
                            signal.LegendText = datapointDescription;

                            _Signals.Add(dataKonfig.sName, new(result.Dates, result.Values, signal, true));
                        }
                    }

                    plot.Axes.AutoScale();
                    _WpfPlot.Refresh();
                }));
            }
            catch (Exception ex) {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
            finally {
                // Released in finally so a failure inside the rebuild does not block later
                // regenerations.
                _RegenerateLock.Release();
            }
        }
        #endregion

        #region [Private Methods]
        /// <summary>
        /// Returns an empty result without fetching when no messenger is set. Otherwise it asks the
        /// DataHandler instance for the last 24 hours up to now.
        /// </summary>
        private async Task<FetchingResult> FetchDataForDiagram(clsDataKonfig dk) {
            if (Messenger is null)
                return new([], [], false);

            var cTokenSource = new CancellationTokenSource();

            try {
                var busyMessage = new BusyMessage(true, "Requesting Data", false);

                // Cancelling the busy indicator cancels the token passed to the fetch.
                busyMessage.SetCancellable(() => {
                    cTokenSource.Cancel();
                });

                Messenger.Send(busyMessage);

                var dataHandler = DataHandler.GetInstance(NotificationService);
                var result = await dataHandler.TryAddAndFetch(
                    dk,
                    dk.sName,
                    DateTime.Now.AddDays(-1),
                    DateTime.Now,
                    _WebsocketSender,
                    Messenger,
                    cTokenSource.Token);

                cTokenSource.Dispose();
                return result;
            }
            catch (Exception ex) {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
                return new([], [], false);
            }
            finally {
                // The closing busy message is sent whether the fetch succeeds, fails or is
                // cancelled.
                cTokenSource.Dispose();
                Messenger.Send(new BusyMessage(false, "Requesting Data", false));
            }
        }

        private async void WpfPlot_MouseEnter(object sender, MouseEventArgs e) {
            await Dispatcher.InvokeAsync(() => {
                // The legend is shown only while the mouse is over the plot.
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
