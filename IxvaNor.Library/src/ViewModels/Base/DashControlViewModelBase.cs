/*
 * Abstract base view model for a grid dashboard whose elements each cover a block of row and
 * column cells. InitializeFromData rebuilds the elements from saved DiagramData. It first swaps
 * each element's configs for the cached instances, then has the factory create the elements. The
 * protected grid helpers let subclasses test placement and hit-testing against the current
 * DashboardElements, and the resize handler adjusts an element's position and size. Static helpers
 * add styled ScottPlot gauges, signals and annotations, while relay commands toggle popups, the
 * flyout and edit mode. Subclasses supply regeneration, element removal and the GoNextIf/CloseIf
 * step handling, which is called with ids built from Title.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.Palettes;
using SiMon_Classes;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace IxvaNor.Library.ViewModels.Base
{
    public abstract partial class DashControlViewModelBase : ViewModelBase, IAnalysationViewModel
    {
        public delegate void RefreshedEventHandler(object sender, EventArgs e);

        public int Rows { get; set; } = 0;

        public int Columns { get; set; } = 0;
        protected readonly IDashboardElementFactory _DashboardElementFactory;
        protected IDashboardElement _DashboardElementBeingDragged = null;
        protected CancellationTokenSource _TokenSource = new CancellationTokenSource();

        [ObservableProperty]
        private ILanguageProvider _LanguageProvider;

        /// <summary>
        /// Toggling this shows or hides the highlight on every element present at that moment;
        /// elements added later are not updated until the next toggle.
        /// </summary>
        [ObservableProperty]
        private bool _DraggingActive;

        [ObservableProperty]
        private bool _IsNotLast;

        [ObservableProperty]
        private bool _IsNotFirst;

        [ObservableProperty]
        private bool _ShowInPopOut = false;

        [ObservableProperty]
        private double _Height;

        [ObservableProperty]
        private string _Title = "";

        [ObservableProperty]
        private bool _IdentifierInputPopUpOpen = false;

        [ObservableProperty]
        private string _IdentifierForDKSave = "";

        [ObservableProperty]
        private bool _DescriptionInputPopUpOpen = false;

        [ObservableProperty]
        private string _DescriptionForDK = "";

        [ObservableProperty]
        private bool _ReadOnly;

        [ObservableProperty]
        private ObservableCollection<IDashboardElement> _DashboardElements = [];

        [ObservableProperty]
        private bool _PropertiesPopUpOpen = false;

        [ObservableProperty]
        private IDashboardElement _OpenedDashboardElement = null;

        [ObservableProperty]
        private ObservableCollection<clsDataKonfig> _OpenedDashboardDKs = null;

        [ObservableProperty]
        private bool _FlyoutIsOpen = true;

        [ObservableProperty]
        private int _FlyoutWidth = 130;

        [ObservableProperty]
        private bool _IsEditMode = true;

        public IMessenger Messenger { get; }

        public GalreRio.IWebsocketSender Websocket { get; }

        public clsCacheBase Cache { get; }

        public SiMon_Common.Services.Notifications.INotificationManagerService NotificationService { get; }

        protected DashControlViewModelBase(
            IMessenger messenger,
            ILanguageProvider languageProvider,
            SiMon_Common.Services.Notifications.INotificationManagerService notificationService,
            clsCacheBase cache,
            GalreRio.IWebsocketSender sender,
            IDashboardElementFactory dashboardElementFactory,
            bool readOnly = false)
        {
            LanguageProvider = languageProvider;
            Messenger = messenger;
            Websocket = sender;
            _DashboardElementFactory = dashboardElementFactory;
            Cache = cache;
            NotificationService = notificationService;

            ReadOnly = readOnly;
            // Default height; InitializeFromData replaces it with the saved value.
            Height = 300;
        }

        /// <summary>
        /// Raised only through RaiseRefreshedEvent, which subclasses call.
        /// </summary>
        public event RefreshedEventHandler Refreshed;

        protected void RaiseRefreshedEvent()
        {
            Refreshed?.Invoke(this, new EventArgs());
        }

        partial void OnDraggingActiveChanged(bool value)
        {
            foreach (var element in DashboardElements)
            {
                if (value)
                    element.ShowHighlight();
                else
                    element.HideHighlight();
            }
        }

        /// <summary>
        /// Forwards the generated change hook to a virtual method so subclasses can react to edit
        /// mode changes.
        /// </summary>
        partial void OnIsEditModeChanged(bool value) => IsEditModeChanged(value);

        protected virtual void IsEditModeChanged(bool value)
        {

        }

        /// <summary>
        /// Builds a fresh collection and assigns it once, so bound views see one property change
        /// instead of one per element.
        /// </summary>
        public virtual void InitializeFromData(DiagramData data)
        {
            ObservableCollection<IDashboardElement> dashboardElements = [];

            if (data.DashboardElements != null)
            {
                // Mutates the passed data in place before the factory sees it; for example, three
                // saved configs of which one name is missing from the cache leave two on that
                // element.
                data.DashboardElements.ForEach(x => x.DataKonfigs = GetRealDKReferencesFromData(x.DataKonfigs));

                var createdElements = data.DashboardElements.Select(x => _DashboardElementFactory.InitializeDashboardElement(NotificationService, Websocket, Messenger, x, ReadOnly)).ToList();

                foreach (var e in createdElements)
                {
                    // The type pattern also rejects null, so factory results that are null or not
                    // elements are skipped.
                    if (e is not IDashboardElement dashboardElement)
                        continue;

                    dashboardElements.Add(dashboardElement);
                }
            }

            Title = data.Title;
            Height = data.Height;
            // Loaded dashboards start outside edit mode; this triggers IsEditModeChanged.
            IsEditMode = false;

            foreach (IDashboardElement element in dashboardElements.Where(x => x == null).ToList())
                dashboardElements.Remove(element);

            DashboardElements = dashboardElements;
        }

        /// <summary>
        /// Left and top resizes move the element by exactly one cell, whatever the size difference,
        /// so the opposite edge stays put. For example, an element at column 4 with width 2 dragged
        /// left to width 3 ends at column 3 with width 3, while shrinking it to width 1 moves it to
        /// column 5. Right and bottom resizes change only the size.
        /// </summary>
        protected virtual async void DashboardElement_Resized(object sender, ResizeDashboardElementEventArgs e)
        {
            if (e.Direction == ResizeDirection.Left)
            {
                if (e.TargetElement.ElementWidth < e.NewValue)
                    e.TargetElement.HorizontalPosition--;
                else
                    e.TargetElement.HorizontalPosition++;

                e.TargetElement.ElementWidth = e.NewValue;
            }
            else if (e.Direction == ResizeDirection.Top)
            {
                if (e.TargetElement.ElementHeight < e.NewValue)
                    e.TargetElement.VerticalPosition--;
                else
                    e.TargetElement.VerticalPosition++;

                e.TargetElement.ElementHeight = e.NewValue;
            }
            else if (e.Direction == ResizeDirection.Right)
                e.TargetElement.ElementWidth = e.NewValue;
            else
                e.TargetElement.ElementHeight = e.NewValue;

            // The element is redrawn only after both position and size are updated.
            await e.TargetElement.Regenerate();
        }

        public void StartDragginFromSelf(clsDataKonfig dk)
        {
            // Only the config's sName travels in the message.
            Messenger.Send(new DragStartedMessage(dk.sName));
        }

        public void StopDragginFromSelf()
        {
            Messenger.Send(new DragFinishedMessage());
        }

        /// <summary>
        /// Keeps the order of the saved list and silently drops configs whose sName is not in the
        /// cache.
        /// </summary>
        private List<clsDataKonfig> GetRealDKReferencesFromData(List<clsDataKonfig> dataList)
        {
            List<clsDataKonfig> newList = [];
            foreach (var dk in dataList)
            {
                if (!Cache.NewDKCacheDictionary.TryGetValue(dk.sName, out var retrievedDK))
                    continue;

                newList.Add(retrievedDK);
            }
                
            return newList;
        }

        /// <summary>
        /// Every cell of the footprint is tested, with i as the column offset and j as the row
        /// offset. A width 2, height 1 element at row 0, column 3 checks (0,3) and (0,4). Cells
        /// covered by the element itself count as occupied if it is already in DashboardElements.
        /// </summary>
        protected bool CheckIfDashboardFits(IDashboardElement dashboardElement, int row, int column)
        {
            for (int i = 0; i < dashboardElement.ElementWidth; i++)
            {
                for (var j = 0; j < dashboardElement.ElementHeight; j++)
                    if (!CheckIfPositionIsFree(row + j, column + i))
                        return false;
            }
            return true;
        }

        protected bool CheckIfPositionIsFree(int row, int column)
        {
            // The occupied set is rebuilt on every call, so CheckIfDashboardFits repeats this for
            // each footprint cell.
            HashSet<(int, int)> occupiedCells = [];
            foreach (var element in DashboardElements)
            {
                var elementRow = element.VerticalPosition;
                var elementCol = element.HorizontalPosition;
                var elementHeight = element.ElementHeight;
                var elementWidth = element.ElementWidth;

                // An element at row 1, column 2 with height 2 and width 1 occupies (1,2) and
                // (2,2).
                for (int r = elementRow; r < elementRow + elementHeight; r++)
                {
                    for (int c = elementCol; c < elementCol + elementWidth; c++)
                        occupiedCells.Add((r, c));
                }
            }

            if (occupiedCells.Contains((row, column)))
                return false;

            return true;
        }

        protected IDashboardElement TryGetDashboardElementForRowColumn(int row, int column)
        {
            foreach (var element in DashboardElements)
            {
                var elementRow = element.VerticalPosition;
                var elementCol = element.HorizontalPosition;
                // Sizes minus one make the bounds inclusive; a width 3 element at column 0 matches
                // columns 0 through 2.
                var height = element.ElementHeight - 1;
                var width = element.ElementWidth - 1;

                if (row < elementRow || row > elementRow + height)
                    continue;
                if (column < elementCol || column > elementCol + width)
                    continue;

                // Returns the first matching element in collection order, or null if no element
                // covers the cell.
                return element;
            }
            return null;
        }

        public static ScottPlot.Plottables.RadialGaugePlot AddSingleRadialGauge(Plot plot, List<double> values, List<string> legendsTexts)
        {
            // Pads the caller's lists to three entries with zero values and empty labels; with
            // three or more values diff is not positive and nothing is added.
            var diff = 3 - values.Count;
            for (int i = 0; i < diff; i++)
            {
                values.Add(0);
                legendsTexts.Add("");
            }

            var plt = plot.Add.RadialGaugePlot(values);
            plt.Font.Color = Color.FromHex("#131519");
            plt.GaugeMode = ScottPlot.RadialGaugeMode.SingleGauge;
            // Starting at 180 degrees with a 180 degree range draws a half circle.
            plt.MaximumAngle = 180;
            plt.StartingAngle = 180;
            plt.Labels = [.. legendsTexts];
            
            return plt;
        }
         
        public static void AddSingleRadialGaugePercentage(Plot plot, List<(double value, string label)> values)
        {
            // Sorts in place by value and then label, then reverses, so the largest value comes
            // first and gets the first palette color.
            values.Sort();
            values.Reverse();

            Microcharts palette = new ScottPlot.Palettes.Microcharts();
            var colorIndex = 0;
            // Draws a full-value background track in the first palette color at 20% opacity, with
            // slot 0 transparent.
            var plt = plot.Add.RadialGaugePlot([100, 0, 100]);
            plt.Colors[0] = Colors.Transparent;
            plt.Colors[2] = palette.GetColor(colorIndex).WithOpacity(.2);
            plt.ShowLevels = false;
            plt.GaugeMode = ScottPlot.RadialGaugeMode.Stacked;
            plt.BackgroundTransparencyFraction = 0;
            plt.MaximumAngle = 180;
            plt.CircularBackground = false;
            plt.StartingAngle = 180;

            foreach (var val in values)
            {
                // Each value gets its own stacked gauge, with only slot 2 visible and labelled and
                // the next palette color.
                var plts = plot.Add.RadialGaugePlot([100, 0, val.value]);
                plts.Colors[0] = Colors.Transparent;
                plts.Colors[2] = palette.GetColor(colorIndex);
                plts.Font.Color = ScottPlot.Color.FromHex("#131519");
                plts.GaugeMode = ScottPlot.RadialGaugeMode.Stacked;
                plts.BackgroundTransparencyFraction = 0;
                plts.MaximumAngle = 180;
                plts.CircularBackground = false;
                plts.StartingAngle = 180;
                plts.Labels = ["", "", val.label];
                colorIndex++;
            }
        }

        public static ScottPlot.Plottables.SignalXY AddSignalXY(Plot plot, double[] dates, double[] values, Color? color = null)
        {
            return plot.Add.SignalXY(dates, values, color);
        }

        public static ScottPlot.Plottables.Annotation AddAnnotationToPlot(Plot plot, string text = "Empty")
        {
            // Centered annotation with fixed border, background and font colors.
            var plt = plot.Add.Annotation(text, Alignment.MiddleCenter);
            plt.LabelBorderRadius = 5;
            plt.LabelPixelPadding = new PixelPadding(3, 3, 1, 3);
            plt.LabelBorderColor = Color.FromHex("#95b8bf");
            plt.LabelBackgroundColor = Color.FromHex("#131519");
            plt.LabelFontColor = Color.FromHex("#95b8bf");

            return plt;
        }

        [RelayCommand]
        public void OpenProperties(IDashboardElement dashboardElement)
        {
            OpenedDashboardElement = dashboardElement;
            // The list is copied into a new collection, but the config objects themselves are
            // shared with the element.
            ObservableCollection<clsDataKonfig> data = [];
            foreach (var dk in dashboardElement.DataKonfigs)
                data.Add(dk);
            OpenedDashboardDKs = data;
            PropertiesPopUpOpen = true;
            // Opening properties also leaves edit mode through ConfirmEdit.
            ConfirmEdit();
        }

        [RelayCommand]
        public void CloseProperties()
        {
            OpenedDashboardElement = null;
            OpenedDashboardDKs = null;
            PropertiesPopUpOpen = false;
        }

        [RelayCommand]
        public async Task RemoveElement(IDashboardElement dashboardElement)
        {
            // Removal from the command always regenerates afterwards.
            await RemoveElement(dashboardElement, true);
        }

        [RelayCommand]
        protected void OpenDKSelection()
        {
            // Step ids are built from Title, so dashboards with the same title produce the same
            // ids.
            Messenger.Send(new OpenDkPanelMessage(false));
            GoNextIf(Title + "Step01Dash");
        }

        [RelayCommand]
        public void ToggleFlyout()
        {
            FlyoutIsOpen = !FlyoutIsOpen;
            // Width is 130 when open and 32 when collapsed.
            FlyoutWidth = 130;
            if (!FlyoutIsOpen)
                FlyoutWidth = 32;
        }

        [RelayCommand]
        public void EditDashboard()
        {
            // Entering edit mode always reopens the flyout at full width.
            IsEditMode = true;
            FlyoutWidth = 130;
            FlyoutIsOpen = true;

            GoNextIf(Title + "Step02Dash");
        }

        [RelayCommand]
        public void ConfirmEdit()
        {
            IsEditMode = false;

            CloseIf(Title + "Step13Dash");
        }

        [RelayCommand]
        protected void CancelDescritpionSettingForDK()
        {
            // Clearing the text means a cancelled entry is not shown the next time the popup
            // opens.
            DescriptionForDK = "";
            DescriptionInputPopUpOpen = false;
        }

        [RelayCommand]
        protected void GetIdentifierForDKSave()
        {
            // Cleared before opening so a previous identifier is not prefilled.
            IdentifierForDKSave = "";
            IdentifierInputPopUpOpen = true;
        }

        [RelayCommand]
        protected void CancelSaveSelfToDK()
        {
            IdentifierForDKSave = "";
            IdentifierInputPopUpOpen = false;
        }

        [RelayCommand]
        public abstract Task Regenerating(bool showNotification = true);

        /// <summary>
        /// When regenerateAfter is true, the implementation is expected to regenerate after
        /// removing the element.
        /// </summary>
        public abstract Task RemoveElement(IDashboardElement dashboardElement, bool regenerateAfter);

        protected abstract void GoNextIf(string matchingID);

        protected abstract void CloseIf(string matchingID);
    }
}
