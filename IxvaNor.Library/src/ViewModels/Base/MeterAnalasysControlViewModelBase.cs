/*
 * Lets a user pick meters, choose a time span and an aggregation level, fetch each selected
 * meter's values, and draw them in a ScottPlot control as bars or smoothed lines, with a DataTable
 * holding the same numbers. Property-change handlers and relay commands all lead into
 * Regenerating, which recalculates every selected meter's FetchingResult and then calls
 * PlotGeneration to rebuild the plot and the table. SelectedMeters is the shared state: each
 * MeterBarWrapper carries its meter instance, fetched values, plottable and color, and the hover
 * and highlight methods read those plottables back. PlotControl is dereferenced without checks by
 * ResetPlot, PlotGeneration and the mouse handlers, so it must be assigned before any of them run.
 * Notifications show English or German text, chosen by AppSettings.Language.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using Newtonsoft.Json.Converters;
using ScottPlot;
using ScottPlot.Plottables;
using ScottPlot.TickGenerators;
using SiMon_Classes;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using SiMon_Common.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.Services;
using GalreRio;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Color = ScottPlot.Color;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class MeterAnalasysControlViewModelBase : BaseViewModel, IAnalysationViewModel
{
    /// <summary>
    /// Raised through RaiseRefreshedEvent at the end of Regenerating, after the plot and table have
    /// been rebuilt.
    /// </summary>
    public event RefreshedEventHandler? Refreshed;
    #region fields
    protected readonly IMessenger _Messenger;
    protected readonly IWebsocketSender _Websocket;
    /// <summary>
    /// Every call goes through a null-conditional operator, so a null service only suppresses
    /// notifications.
    /// </summary>
    protected readonly INotificationManagerService _NotificationService;
    /// <summary>
    /// Used only by SettingPropertyChanged, which also tolerates null.
    /// </summary>
    protected readonly SiMon_Common.Interfaces.Services.ILocalStorageService _LocalStorageService;

    public delegate void RefreshedEventHandler(object sender, EventArgs e);

    /// <summary>
    /// This class only sets this from the constructor argument and never reads it.
    /// </summary>
    [ObservableProperty]                                private bool _ReadOnly;
    [ObservableProperty]                                private ILanguageProvider _LanguageProvider;
    [ObservableProperty]                                private bool _DraggingActive = false;
    [ObservableProperty]                                private bool _IsNotLast = true;
    [ObservableProperty]                                private bool _IsNotFirst = false;
    // Color Scheme
    public ScottPlot.Color ScottForeground { get; set; } = ScottPlot.Color.FromHex("#95b8bf");
    /// <summary>
    /// Used, at 70% opacity, as the background of the hover value labels; ScottForeground colors
    /// the axes and the label text.
    /// </summary>
    public ScottPlot.Color ScottBackground { get; set; } = ScottPlot.Color.FromHex("#131519");

    /// <summary>
    /// Main chart. ResetPlot and PlotGeneration use it without a null check.
    /// </summary>
    [ObservableProperty]                                protected IPlotControl _PlotControl;
    /// <summary>
    /// -1 means no row is selected.
    /// </summary>
    [ObservableProperty]                                private int _SelectedDataGridIndex = -1;
    /// <summary>
    /// Replaced as a whole by AddAllTimeBarAndTable and FillPlotAndTable. ResetPlot clears only its
    /// rows, so the old columns stay until the next replacement.
    /// </summary>
    [ObservableProperty]                                private DataTable _MeterDataTable = new DataTable();
    [ObservableProperty]                                private double _MeterListHighlightBorderOpacity = 0.6;
    [ObservableProperty]                                private double _DiagramHighlightBorderOpacity = 0.6;
    /// <summary>
    /// Only CreateStandardDeviationPlot draws into this control.
    /// </summary>
    [ObservableProperty]                                protected IPlotControl _StandardDeviationPlotControl;

    [ObservableProperty]                                private bool _ShowLeftPanel = true;
    /// <summary>
    /// Closed whenever a meter is added, the analysis is reset, or the cancel command runs.
    /// </summary>
    [ObservableProperty]                                private bool _TimespanSelectionIsOpen = false;
    [ObservableProperty]                                private bool _ShowInPopOut = false;

    #region Viewpart

    [ObservableProperty]                                private double _Height = 400;
    [ObservableProperty]                                private string _Title = "";

    /// <summary>
    /// Filled in the constructor with the current year and the 30 years before it.
    /// </summary>
    [ObservableProperty]                                private ObservableCollection<int> _SelectableYears = [];
    /// <summary>
    /// Month numbers 1 to 12, fixed.
    /// </summary>
    [ObservableProperty]                                private ObservableCollection<int> _SelectableMonths = [1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12];
    /// <summary>
    /// Each change runs SelectedAggregationLevelChanged. AddMeterToAnalasys copies the current
    /// value into each new MeterInstance, so meters added earlier keep the level they were created
    /// with.
    /// </summary>
    [ObservableProperty]                                private AggregationLevel _SelectedAggregationLevel = AggregationLevel.None;
    /// <summary>
    /// True for any level that compares greater than None in the enum.
    /// </summary>
    [ObservableProperty]                                private bool _MetaTypeIsSelected = false;
    /// <summary>
    /// This flag and the three below each reset the analysis when changed. AllTimeIsSelected makes
    /// PlotGeneration use date-positioned bars; MonthsIsSelected and DaysIsSelected choose the tick
    /// range in FillPlotAndTable.
    /// </summary>
    [ObservableProperty]                                private bool _AllTimeIsSelected = true;
    [ObservableProperty]                                private bool _YearsIsSelected = false;
    [ObservableProperty]                                private bool _MonthsIsSelected = false;
    [ObservableProperty]                                private bool _DaysIsSelected = false;

    /// <summary>
    /// The three Allow flags are recomputed from the aggregation level in
    /// SelectedAggregationLevelChanged.
    /// </summary>
    [ObservableProperty]                                private bool _AllowYearSelection = false;
    [ObservableProperty]                                private int _SelectedYear = 0;
    [ObservableProperty]                                private bool _AllowMonthSelection = false;
    [ObservableProperty]                                private int _SelectedMonth = 0;
    [ObservableProperty]                                private bool _AllowDaySelection = false;
    [ObservableProperty]                                private int _SelectedDay = 0;

    /// <summary>
    /// Meters available for analysis. After each add, the list is replaced by a copy sorted by
    /// Name, so bindings receive a PropertyChanged for the whole collection.
    /// </summary>
    [ObservableProperty]                                private ObservableCollection<MeterBasis> _Meters = [];
    /// <summary>
    /// The series currently plotted, one wrapper per meter and time selection. The same meter can
    /// appear more than once.
    /// </summary>
    [ObservableProperty]                                private ObservableCollection<MeterBarWrapper> _SelectedMeters = [];
    /// <summary>
    /// A change triggers Regenerating(false). When true, bars share one slot and each starts on the
    /// running total of the bars before it.
    /// </summary>
    [ObservableProperty]                                private bool _StackBars = false;
    /// <summary>
    /// A change triggers Regenerating(false). When true, series after the first get their own
    /// colored left axis.
    /// </summary>
    [ObservableProperty]                                private bool _AllowMultiAxis = false;
    /// <summary>
    /// The initial value comes from AppSettings, and every change is written to local storage
    /// through InterpolateDataChanged.
    /// </summary>
    [ObservableProperty]                                private bool _InterpolateData = true;
    /// <summary>
    /// Filters each fetched result before MeterCalculationsProvider computes values from it.
    /// </summary>
    [ObservableProperty]                                private ValidDataConstraint _ValidDataConstraint = new ();
    /// <summary>
    /// Passed to GetDataKonfigForAggregationLevel to choose which data configuration to fetch from.
    /// </summary>
    [ObservableProperty]                                private bool _UsePrecalculatedDKs = true;


    #endregion
    // Diagram
    protected Text? _ScatterHighlightValueText = null;
    protected Text? _BarHighlightValueText = null;
    /// <summary>
    /// Kept so its outline can be reset to 0 when the mouse moves to a different bar.
    /// </summary>
    protected Bar? _LastHighlightedBar = null;
    #endregion


    #region constructor
    /// <summary>
    /// Default constructor
    /// </summary>
    protected MeterAnalasysControlViewModelBase(IMessenger messenger, clsCacheBase cache, IWebsocketSender websocketSender, ILanguageProvider languageProvider, INotificationManagerService notificationService, SiMon_Common.Interfaces.Services.ILocalStorageService localStorageService, bool readOnly = false) : base(messenger)
    {
        _Messenger = messenger;
        // Regenerating returns at once while this is null.
        Cache = cache;
        _Websocket = websocketSender;
        _NotificationService = notificationService;
        _LocalStorageService = localStorageService;
        LanguageProvider = languageProvider;
        ReadOnly = readOnly;
        // The generated setter calls OnInterpolateDataChanged only when the value differs from the
        // default true, and that handler writes the same value back to local storage.
        InterpolateData = AppSettings.InterpolateMeterCalculationData;

        int currentYear = DateTime.Now.Year;
        // 31 years, newest first.
        SelectableYears = [.. Enumerable.Range(currentYear - 30, 31).Reverse()];
    }
    #endregion
    #region public properties
    public clsCacheBase Cache { get; }
    #endregion
    #region property changed handlers
    /// <summary>
    /// These handlers are async void, so code that sets the property does not wait for the reset or
    /// regeneration to finish.
    /// </summary>
    async partial void OnSelectedAggregationLevelChanged(AggregationLevel value) => await SelectedAggregationLevelChanged(value);

    /// <summary>
    /// Every change of these four flags, including a change to false, runs a full reset.
    /// </summary>
    async partial void OnAllTimeIsSelectedChanged(bool value) => await ResetCurrentAnalasys();

    async partial void OnYearsIsSelectedChanged(bool value) => await ResetCurrentAnalasys();

    async partial void OnMonthsIsSelectedChanged(bool value) => await ResetCurrentAnalasys();

    async partial void OnDaysIsSelectedChanged(bool value) => await ResetCurrentAnalasys();

    /// <summary>
    /// Both layout flags refetch and redraw without a success notification.
    /// </summary>
    async partial void OnStackBarsChanged(bool value) => await Regenerating(false);

    async partial void OnAllowMultiAxisChanged(bool value) => await Regenerating(false);

    partial void OnInterpolateDataChanged(bool value) => InterpolateDataChanged(value);
    #endregion
    #region public methods

    protected void RaiseRefreshedEvent()
    {
        Refreshed?.Invoke(this, new EventArgs());
    }

    /// <summary>
    /// Initialize from existing data.
    /// </summary>
    /// <param name="data"></param>
    public void InitializeFromData(DiagramData data)
    {
        // A null MeterElements keeps the current Meters. This method never sets SelectedMeters.
        if (data.MeterElements != null) Meters = new ObservableCollection<MeterBasis>(data.MeterElements);
        Title = data.Title;
        Height = data.Height;
        // The level is set first, so its handler computes the Allow flags before the time-span
        // flags are applied. Each flag that actually changes then starts another reset.
        SelectedAggregationLevel = data.SelectedAggregationLevel;
        AllTimeIsSelected = data.AllTimeIsSelected;
        YearsIsSelected = data.YearsIsSelected;
        MonthsIsSelected = data.MonthsIsSelected;
        DaysIsSelected = data.DaysIsSelected;
    }

    /// <summary>
    /// Called when user changes AggregationLevel.
    /// </summary>
    /// <param name="value"></param>
    /// <returns></returns>
    protected async Task SelectedAggregationLevelChanged(AggregationLevel value)
    {
        // Any level above None counts as a meta-type selection.
        if (value > AggregationLevel.None) MetaTypeIsSelected = true;
        else MetaTypeIsSelected = false;

        // All three flags are cleared first, then enabled per level: Hourly enables day, month and
        // year; Daily enables month and year; Weekly and Monthly enable year only; Yearly and None
        // enable nothing.
        AllowDaySelection = false;
        AllowMonthSelection = false;
        AllowYearSelection = false;

        switch (value)
        {
            case AggregationLevel.Hourly:
                AllowDaySelection = true;
                AllowMonthSelection = true;
                AllowYearSelection = true;
                break;
            case AggregationLevel.Daily:
                AllowMonthSelection = true;
                AllowYearSelection = true;
                break;
            case AggregationLevel.Weekly:
                AllowYearSelection = true;
                break;
            case AggregationLevel.Monthly:
                AllowYearSelection = true;
                break;
            case AggregationLevel.None:
            case AggregationLevel.Yearly:
            default:
                break;
        }
        await ResetCurrentAnalasys();
    }

    /// <summary>
    /// The key string ties this value to the stored interpolation setting.
    /// </summary>
    protected void InterpolateDataChanged(bool value) => SettingPropertyChanged("interpolate_meter_calculation_data_id", value);

    protected async Task ResetCurrentAnalasys()
    {
        // Checked before clearing, so the reset notice appears only when something had been
        // plotted.
        bool plotHasContent = SelectedMeters.Any();
        TimespanSelectionIsOpen = false;
        SelectedMeters.Clear();
        // With an empty selection, this rebuilds an empty plot and an empty table.
        await Regenerating(false);
        if(plotHasContent) ShowGenericInformation("Meteranalasys reset", "Zähleranalyse zurückgesetzt");
    }

    public async Task AddMeterToAnalasys(MeterBasis meter, int? year, int? month, int? day, AggregationWeekdays aggregationWeekdays, Aggregation aggregation, bool regenerateAfter = true)
    {
        TimespanSelectionIsOpen = false;
        // The aggregation level comes from the view model's current SelectedAggregationLevel, not
        // from a parameter.
        MeterInstance meterInstance = new(meter, year, month, day, aggregation, SelectedAggregationLevel, aggregationWeekdays);
        // The wrapper starts with an empty, no-data FetchingResult, so PlotGeneration skips it
        // until Regenerating fills it.
        MeterBarWrapper meterWrapper = new(meterInstance, new([], [], false), null!);
        SelectedMeters.Add(meterWrapper);
        // Passing false lets a caller add several meters and regenerate once.
        if(regenerateAfter) await Regenerating(true);
    }

    public MeterBasis TryAddMeterAndReturn(clsDataKonfig baseMeterDK, string? description = null) 
    {
        // An existing meter is matched with == on BaseDataKonfig, so adding the same configuration
        // twice returns the existing entry instead of a duplicate.
        var meterBasis = Meters.FirstOrDefault(x => x.BaseDataKonfig == baseMeterDK);
        
        if (meterBasis == null)
        {
            meterBasis = new MeterBasis(baseMeterDK);
            if (description != null) meterBasis.Name = description;
            Meters.Add(meterBasis);
        }

        // The list is re-sorted and replaced even when nothing was added.
        Meters = [.. Meters.OrderBy(x => x.Name)];

        return meterBasis;
    }


    protected void PlotGeneration(bool resetDoneAlready)
    {
        // Regenerating passes true because it has already reset the plot before fetching.
        if(!resetDoneAlready) ResetPlot();
        // Meters whose fetch failed or was skipped do not appear in the plot or the table.
        IEnumerable<MeterBarWrapper> validMeters = SelectedMeters.Where(x => x.FetchingResult.HasData);
        if (validMeters.Any())
        {
            if (AllTimeIsSelected) AddAllTimeBarAndTable(validMeters);
            else FillPlotAndTable(validMeters);
        }

        // DateTimeTicksBottom and NumericTicksBottom can install a new bottom axis, so its color
        // is applied again after the data has been added.
        PlotControl.Plot.Axes.Color(PlotControl.Plot.Axes.Bottom, ScottForeground);
        PlotControl.Plot.Axes.AutoScale();

        PlotControl.Refresh();
    }

    protected void AddAllTimeBarAndTable(IEnumerable<MeterBarWrapper> validMeters)
    {
        // When stacking, every bar uses the full slot width, because meterCount is 1.
        int meterCount = StackBars ? 1 : validMeters.Count();
        int count = 0;
        double? barSize = null;

        // Slot width in days, the unit of the date axis. A null result (level None) leaves the
        // plot and table untouched.
        double? aggregationLevelSize = GetScottPlotSize(SelectedAggregationLevel);
        if (aggregationLevelSize == null) return;
        // Each group of bars fills 90% of its slot. Example for Daily with 3 meters: 0.9 days per
        // group, so each bar is 0.3 days wide.
        barSize = (double) aggregationLevelSize * 0.9;

        DataTable dataTable = new DataTable("MeterDataTable");
        // The table's columns span from the earliest date to the latest date across all plotted
        // meters.
        var min = validMeters.Select(x => x.FetchingResult.Dates.Min()).Min();
        var max = validMeters.Select(x => x.FetchingResult.Dates.Max()).Max();
        AddColumnsToDataTable(dataTable, min, max, SelectedAggregationLevel);

        // Running bar tops used for stacking. While it is empty, every bar's base is 0.
        double[] nextBarBases = [];
        foreach (var meter in validMeters)
        {
            // Continuing the Daily, 3-meter example: ApplyOffset moves the bars -0.3167, 0 and
            // +0.3167 days from each date, so they sit side by side.
            double[] interval = meter.FetchingResult.Dates.Select(x => ApplyOffset(x, meterCount, count, (double)aggregationLevelSize, 0.95)).ToArray();

            var bar = PlotControl.Plot.Add.Bars(interval, MeterCalculationsProvider.MergeAndSumArrays(meter.FetchingResult.Values, nextBarBases, interval.Length));
            // The first bar's fill color stands for the whole series. It colors the axis and is
            // copied to meter.Color.
            var firstBarColorFallback = bar.Bars.FirstOrDefault()?.FillColor;

            meter.Plottable = bar;
            int barCount = 0;
            bar.Bars.ForEach(bar =>
            {
                bar.LineWidth = 0;
                // Bars beyond the length of nextBarBases start at 0.
                bar.ValueBase = nextBarBases.Length > barCount ? nextBarBases[barCount] : 0;
                bar.Size = (double)barSize / meterCount;
                barCount++;
            });
         
            // Bases grow only when stacking; otherwise every bar starts at 0.
            if (StackBars)
                nextBarBases = MeterCalculationsProvider.MergeAndSumArrays(meter.FetchingResult.Values, nextBarBases);

            // After this bar is added, a count above 1 means another plottable already exists, so
            // this series gets its own left axis. The first series keeps the default left axis,
            // colored with its own color.
            if(AllowMultiAxis && PlotControl.Plot.PlottableList.Count > 1 && !StackBars)
                bar.Axes.YAxis = AddMultiAxis(firstBarColorFallback);
            else
                ApplyCustomColorToAxis(PlotControl.Plot.Axes.Left, AllowMultiAxis && !StackBars ? firstBarColorFallback : null, ScottForeground);

            if (firstBarColorFallback.HasValue) 
                meter.Color = ColorProvider.ConvertScottPlotToDrawing(firstBarColorFallback.GetValueOrDefault());

            // The columns start at the earliest date of all meters, so this meter's row starts at the
            // column of its own first date.
            DataTable leadingColumns = new();
            // Example for Daily, with min on day 1 and this meter starting on day 3: the temporary
            // table gets 3 default columns plus day 1, day 2 and day 3, which is 6 columns. 6 - 1
            // = 5, the index of day 3 in dataTable.
            AddColumnsToDataTable(leadingColumns, min, meter.FetchingResult.Dates[0], SelectedAggregationLevel);
            AddRowToDataTable(dataTable, meter.FetchingResult.Values, meter.MeterInstance.MeterBasis.Name, meter.MeterInstance.MeterBasis.BaseDataKonfig?.Einheit, meter.MeterInstance.SelectionDescription, leadingColumns.Columns.Count - 1);
            count++;
        }
        PlotControl.Plot.Axes.DateTimeTicksBottom();
        MeterDataTable = dataTable;

    }

    protected void FillPlotAndTable(IEnumerable<MeterBarWrapper> validMeters)
    {
        // Only Sum meters are drawn as bars and share the slot; meters with any other aggregation
        // become lines. Stacking collapses all bars into one slot.
        int barMeterCount = StackBars ? 1 : validMeters.Count(x => x.MeterInstance.Aggregation == Aggregation.Sum);
        int count = 0;
        DataTable dataTable = new DataTable("MeterDataTable");

        var pointAxis = PlotControl.Plot.Axes.NumericTicksBottom();
        // The tick labels also become the table's column headers, so column 3 lines up with
        // position 1.
        var ticks = GetTicksForBar(SelectedAggregationLevel, MonthsIsSelected, DaysIsSelected);
        var ticksGenerator = new NumericAutomatic { Ticks = ticks };
        AddColumnsToDataTable(dataTable, ticks.Select(x => x.Label).ToList());
        double[] nextBarBases = [];
        foreach (var meter in validMeters)
        {
            double[] values = meter.FetchingResult.Values;
            // Values sit at positions 1..n. With 2 Sum meters, the offsets are (count - 0.5) × 0.5
            // × 0.85, which gives ±0.2125, and each bar is 0.8 / 2 = 0.4 wide.
            double[] interval = Enumerable.Range(1, values.Length).Select(x => ApplyOffset(x, barMeterCount, count, 1, 0.85)).ToArray();

            if (meter.MeterInstance.Aggregation == Aggregation.Sum)
            {
                var bar = PlotControl.Plot.Add.Bars(interval, MeterCalculationsProvider.MergeAndSumArrays(values, nextBarBases, interval.Length));
                // Bars go behind any lines already drawn, so lines stay visible.
                PlotControl.Plot.MoveToBack(bar);
                var firstBarColorFallback = bar.Bars.FirstOrDefault()?.FillColor;

                meter.Plottable = bar;
                int barCount = 0;
                bar.Bars.ForEach(bar =>
                {
                    bar.LineWidth = 0;
                    bar.ValueBase = nextBarBases.Length > barCount ? nextBarBases[barCount] : 0;
                    bar.Size = 0.8 / barMeterCount;
                    barCount++;
                });
                if (StackBars)
                    nextBarBases = MeterCalculationsProvider.MergeAndSumArrays(values, nextBarBases);

                if (AllowMultiAxis && PlotControl.Plot.PlottableList.Count > 1 && !StackBars)
                    bar.Axes.YAxis = AddMultiAxis(firstBarColorFallback);
                else
                    bar.Axes.YAxis = ApplyCustomColorToAxis(PlotControl.Plot.Axes.Left, AllowMultiAxis && !StackBars ? firstBarColorFallback : null, ScottForeground);

                if (firstBarColorFallback.HasValue) meter.Color = ColorProvider.ConvertScottPlotToDrawing(firstBarColorFallback.GetValueOrDefault());
                // Only Sum meters advance count, so line meters do not shift the bar positions.
                count++;
            }
            else
            {
                // Lines use the plain positions 1..n with no offset, so they pass through the
                // middle of each bar group.
                var scatter = PlotControl.Plot.Add.Scatter(Enumerable.Range(1, values.Length).Select(x => (double)x).ToArray(), values);
                    scatter.Smooth = true;
                    scatter.SmoothTension = 1;
                var scatterColor = ColorProvider.ConvertScottPlotToDrawing(scatter.Color);
                meter.Color = scatterColor;

                meter.Plottable = scatter;
                // If the line is the first plottable while stacking with bars present, it gets its
                // own axis, because the stacked bars take the default left axis. Otherwise a first
                // line takes the left axis in its own color, and any later line gets a new axis.
                if (!AllowMultiAxis)
                    ApplyCustomColorToAxis(PlotControl.Plot.Axes.Left, null, ScottForeground);
                else if (PlotControl.Plot.PlottableList.Count == 1)
                {
                    if (StackBars && validMeters.Any(x => x.MeterInstance.Aggregation == Aggregation.Sum))
                        scatter.Axes.YAxis = AddMultiAxis(scatter.Color);
                    else
                        ApplyCustomColorToAxis(PlotControl.Plot.Axes.Left, scatter.Color, ScottForeground);
                }
                else
                    scatter.Axes.YAxis = AddMultiAxis(scatter.Color);
            }

            
            // Rows follow the order of validMeters, with values starting at column 3.
            AddRowToDataTable(dataTable, values, meter.MeterInstance.MeterBasis.Name, meter.MeterInstance.MeterBasis.BaseDataKonfig?.Einheit, meter.MeterInstance.SelectionDescription);
        }

        if(SelectedAggregationLevel == AggregationLevel.Monthly)
        {
            ticksGenerator.LabelFormatter = FormatMonthLabel;

            static string FormatMonthLabel(double position)
            {
                // Tick positions are 1-based, so position 1 maps to MonthNames[0].
                int index = (int)position - 1;
                // MonthNames has 13 entries, the last empty, so position 13 gives an empty label.
                if (index < 0 || index > 12) return "";
                string item = (string)CultureInfo.CurrentCulture.DateTimeFormat.MonthNames.GetValue(index);
                return item ?? "";
            }
        }

        // The generator is installed on the axis returned by NumericTicksBottom at the start of
        // this method.
        pointAxis.TickGenerator = ticksGenerator;
        MeterDataTable = dataTable;
    }

    protected void MouseMove(Point position)
    {
        // The mouse position is scaled by DisplayScale so it is in the pixel space the plot
        // renders in.
        float x = position.X * PlotControl.DisplayScale;
        float y = position.Y * PlotControl.DisplayScale;

        //Highlight Meterplottable (Bar/Scatter)
        Bar? hoveredBar = null;
        DataPoint? hoveredScatter = null;
        MeterBarWrapper? barOwner = null;
        MeterBarWrapper? scatterOwner = null;
        foreach (var meter in SelectedMeters)
        {
            if (meter.Plottable == null) continue;

            // Each plottable converts the pixel with its own axes, because with multiple axes the
            // same pixel maps to a different Y value for each series.
            var coordinateFromMouse = meter.Plottable.Axes.GetCoordinates(new Pixel(x, y));

            //hoverd Bar from interval bar
            if (hoveredBar == null)
            {
                hoveredBar = TryGetBarUnderMouse(meter.Plottable, coordinateFromMouse);
                // barOwner is overwritten on every pass until a bar is found, so it names the
                // bar's owner only when hoveredBar is set.
                barOwner = meter;
            }

            //hoverd Point from scatter
            var hoveredScatterLocal = TryGetScatterUnderMouse(meter.Plottable, PlotControl.Plot, coordinateFromMouse);
            if (hoveredScatterLocal is not { IsReal: true })
                continue;
            // Across all line series, the point closest to the mouse wins. Each distance is
            // measured in that series' own coordinates.
            if (hoveredScatter is { Coordinates: var h } && h.Distance(coordinateFromMouse) < hoveredScatterLocal.Value.Coordinates.Distance(coordinateFromMouse))
                continue;

            hoveredScatter = hoveredScatterLocal;
            scatterOwner = meter;
        }

        bool scatterIsOverAnyBar = false;
        if (hoveredScatter != null && scatterOwner != null)
        {
            if(_ScatterHighlightValueText != null) PlotControl.Plot.Remove(_ScatterHighlightValueText);
            _ScatterHighlightValueText = CreateAndAddText(PlotControl, ScottForeground, ScottBackground, hoveredScatter.Value.Y, hoveredScatter.Value.Coordinates, scatterOwner, true);
            // Once a line label is shown, the bar label is placed to the right of its bar, while
            // the line label goes to the left of its point.
            scatterIsOverAnyBar = true;
        }

        if (hoveredBar != null && barOwner != null)
        {
            // The previous bar's outline is cleared before the new bar gets its 2-pixel outline,
            // so only one bar is outlined at a time.
            if (_LastHighlightedBar != null && _LastHighlightedBar != hoveredBar) _LastHighlightedBar.LineWidth = 0;
            _LastHighlightedBar = hoveredBar;
            _LastHighlightedBar.LineWidth = 2;

            if (_BarHighlightValueText != null) PlotControl.Plot.Remove(_BarHighlightValueText);
            // Without a line label, a bar in the right half of the visible X range puts its label
            // on its left side. The center is Width / 2 + Min of the bottom axis.
            _BarHighlightValueText = CreateAndAddText(PlotControl, ScottForeground, ScottBackground, hoveredBar.Value, new Coordinates(hoveredBar.Position, hoveredBar.Rect.Top), barOwner, !scatterIsOverAnyBar && PlotControl.Plot.Axes.Bottom.Width / 2 + PlotControl.Plot.Axes.Bottom.Min < hoveredBar.Position);
        }

        PlotControl.Refresh();
    }

    protected async Task<FetchingResult> FetchDataForCalculation(clsDataKonfig? dk, DateTime fromDate, DateTime toDate)
    {
        // A missing configuration returns an empty no-data result without sending any busy
        // messages.
        if (dk == null || _Messenger == null) return new([], [], false);
        CancellationTokenSource cancellationTokenSource = new();
        try
        {
            BusyMessage busyMessage = new(true, "Requesting Data", false, "");
            // The busy indicator can cancel the request through this token source.
            busyMessage.SetCancellable(cancellationTokenSource.Cancel);
            _Messenger.Send<BusyMessage>(busyMessage);

            var dataHandler = DataHandler.GetInstance(_NotificationService);
            return await dataHandler.TryAddAndFetch(dk, dk.sName, fromDate, toDate, _Websocket, _Messenger, cancellationTokenSource.Token);
        }
        catch (Exception ex)
        {
            // Any exception, including cancellation, becomes an error notification and an empty
            // no-data result.
            ShowGenericError(ex.Message, ex.Message);
            return new([], [], false);
        }
        finally
        {
            cancellationTokenSource.Dispose();
            // Sent on both the success path and the failure path, so the busy indicator is hidden
            // again.
            _Messenger.Send<BusyMessage>(new(false, "Requesting Data", false, "")); //hideBusyIndicator
        }
    }

    public void StartDragginFromSelf(clsDataKonfig dk)
    {
        _Messenger.Send(new DragStartedMessage(dk.sName));
    }

    public void StopDragginFromSelf()
    {
        _Messenger.Send(new DragFinishedMessage());
    }
    #endregion
    #region AsyncCommands
    [RelayCommand]
    public async Task Regenerating(bool showNotification = true)
    {
        // With no cache, nothing is reset or redrawn.
        if (Cache == null) return;
        // The plot is reset before the slow fetches, and PlotGeneration(true) then skips a second
        // reset.
        ResetPlot();
        // Iterates over a snapshot, so the collection can change during the awaits without
        // breaking the loop.
        foreach (var meter in SelectedMeters.ToList())
        {
            meter.MeterInstance.GetTimeDescription();
            var meterInstance = meter.MeterInstance;
            var dkToFetchFrom = MeterCalculationsProvider.GetDataKonfigForAggregationLevel(meterInstance.MeterBasis.BaseDataKonfig, meterInstance.AggregationLevel, UsePrecalculatedDKs, Cache);
            var fromToDate = MeterCalculationsProvider.GetFromToDateFromSelection(meterInstance.SelectedYear, meterInstance.SelectedMonth, meterInstance.SelectedDay);
            // A selection without a valid date range is skipped, and that meter keeps its previous
            // FetchingResult, so it is still plotted if that result had data.
            if (fromToDate == null) continue;
            var (from, to) = ((DateTime, DateTime))fromToDate;

            var fetchingResult = await FetchDataForCalculation(dkToFetchFrom, from, to);

            var validatedResults = ValidDataConstraint.ValidateValues(fetchingResult);

            var values = MeterCalculationsProvider.CalculateMeterValues(validatedResults, meterInstance, from, to, InterpolateData);
            // Median meters get a second pass over the computed values.
            if (meterInstance.Aggregation == Aggregation.Median) values = MeterCalculationsProvider.CalculateMedian(values, meterInstance);

            // Checked after fetching. The meter is skipped and keeps its previous result.
            if (meterInstance.AggregationLevel == AggregationLevel.None)
            {
                ShowGenericError("No valid meter interval type was set", "Zähler-Interval wurde nicht korrekt gesetzt");
                continue;
            }
            if (values == null)
            {
                ShowGenericError("Meter values for " + meterInstance.MeterBasis.BaseDataKonfig?.sName + " could not be loaded", "Zählerwerte für " + meterInstance.MeterBasis.BaseDataKonfig?.sName + " konnten nicht geladen werden");
                continue;
            }

            // The wrapper is updated in place, so the instance held by SelectedMeters changes.
            meter.FetchingResult = values;
        }

        // A new collection with the same items raises PropertyChanged, so bound views refresh.
        SelectedMeters = new(SelectedMeters);

        PlotGeneration(true);
        RaiseRefreshedEvent();
        if (showNotification) ShowGenericSuccess("Regenerated", "Regeneriert");
    }

    [RelayCommand]
    protected void CancelTimespanSelection()
    {
        TimespanSelectionIsOpen = false;
    }

    [RelayCommand]
    protected async Task ResetSelection()
    {
        // Unlike ResetCurrentAnalasys, this shows no reset notice and leaves the timespan popup
        // open.
        SelectedMeters = [];
        await Regenerating(false);
    }

    /// <summary>
    /// Creates a MeterBasis and appends it
    /// </summary>
    /// <param name="baseMeterDK"></param>
    [RelayCommand]
    protected void AddMeter(clsDataKonfig baseMeterDK)
    {
        var meter = new MeterBasis(baseMeterDK);
        // A duplicate is matched with == on the configuration and reports an error instead of
        // being added. The list is re-sorted in both cases.
        if (Meters.Any(x => x.BaseDataKonfig == baseMeterDK)) ShowGenericError("Analasys already contains this datarow", "Analyse enthält diese Datenreihe bereits");
        else Meters.Add(meter);

        Meters = new(Meters.OrderBy(x => x.Name));
    }

    [RelayCommand]
    protected async Task RemoveMeter(MeterBasis meter)
    {
        Meters.Remove(meter);

        // All plotted series of the removed meter are removed too. The plot is rebuilt, with a
        // notification, only if any existed.
        var selectedMeters = SelectedMeters.Where(x => x.MeterInstance.MeterBasis == meter).ToList();
        foreach(var selectedMeter in selectedMeters) SelectedMeters.Remove(selectedMeter);

        if(selectedMeters.Count != 0) await Regenerating(true);
    }

    [RelayCommand]
    protected async Task RemoveSelectedMeter(MeterBarWrapper meterWrapper)
    {
        SelectedMeters.Remove(meterWrapper);
        await Regenerating(false);
    }

    [RelayCommand]
    protected void OpenDKSelection()
    {
        _Messenger.Send(new OpenDkPanelMessage(true));
    }
    #endregion

    #region plot utility
    protected void ResetPlot()
    {
        MeterDataTable.Clear();
        // Removing every left axis also discards the extra axes added for multiple series, and one
        // fresh default left axis is added back.
        PlotControl.Plot.Axes.Remove(Edge.Left);
        PlotControl.Plot.Axes.AddLeftAxis();
        PlotControl.Plot.Grid.YAxisStyle.IsVisible = true;
        PlotControl.Plot.Grid.XAxisStyle.IsVisible = false;
        PlotControl.Plot.Grid.MajorLineColor = Color.FromHex("#0e3d54");
        // Removes all plottables, including any hover labels still on the plot.
        PlotControl.Plot.Clear();
        // The bottom axis is reset to dates, and FillPlotAndTable switches it to numeric when
        // needed.
        PlotControl.Plot.Axes.DateTimeTicksBottom();
        PlotControl.Plot.Axes.Color(ScottForeground);
        PlotControl.Plot.Axes.Margins(0.01, 0.01, 0, 0.03);
        // Benchmark display, drag-pan and drag-zoom are turned off for the user.
        PlotControl.UserInputProcessor.DoubleLeftClickBenchmark(false);
        PlotControl.UserInputProcessor.LeftClickDragPan(false, false, false);
        PlotControl.UserInputProcessor.RightClickDragZoom(false, false, false);
        PlotControl.Plot.Legend.Alignment = ScottPlot.Alignment.UpperLeft;
        PlotControl.Plot.Legend.BackgroundColor = ScottPlot.Color.FromHex("#736845");
        PlotControl.Plot.Legend.FontColor = ScottPlot.Color.FromHex("#1d1311");
    }

    protected ScottPlot.AxisPanels.LeftAxis AddMultiAxis(Color? color)
    {
        // Each call adds a new left axis. Without a color, the axis keeps the library's default
        // styling.
        if(color == null) return PlotControl.Plot.Axes.AddLeftAxis();

        var axis = PlotControl.Plot.Axes.AddLeftAxis();
        ApplyCustomColorToAxis(axis, color, ScottForeground);

        return axis;
    }

    /// <summary>
    /// The frame and ticks take the series color, while tick labels always use defaultColor. The
    /// same axis is returned so callers can assign it.
    /// </summary>
    protected static IYAxis ApplyCustomColorToAxis(IYAxis axis, Color? scottColor, ScottPlot.Color defaultColor)
    {
        if (scottColor.HasValue)
        {
            var axisColor = (Color)scottColor;
            axis.FrameLineStyle.Color = axisColor;
            axis.MajorTickStyle.Color = axisColor;
            axis.MinorTickStyle.Color = axisColor;
            axis.TickLabelStyle.ForeColor = defaultColor;
        }
        else
        {
            axis.FrameLineStyle.Color = defaultColor;
            axis.MajorTickStyle.Color = defaultColor;
            axis.MinorTickStyle.Color = defaultColor;
            axis.TickLabelStyle.ForeColor = defaultColor;
        }

        return axis;
    }

    public void HighlightMeter(MeterBarWrapper meter)
    {
        foreach (var entry in SelectedMeters)
        {
            // The chosen series moves to the front, and a line is also thickened to 2. All other
            // series fade to 40% opacity.
            if (entry == meter && meter.Plottable != null)
            {
                if (meter.Plottable is Scatter s) s.LineWidth = 2;
                PlotControl.Plot.MoveToFront(meter.Plottable);
            }
            else
            {
                // Bars fade from their first bar's fill color, so the base color is read from the
                // bars themselves.
                if (entry.Plottable is BarPlot b && b.Bars.FirstOrDefault() is { FillColor: { } fill })
                    b.Color = fill.WithOpacity(0.4);
                else if (entry.Plottable is Scatter s)
                {
                    s.LineWidth = 1;
                    s.Color = s.Color.WithOpacity(0.4);
                }
            }
        }

        // With multiple axes, the chosen series' axis frame is drawn wider so the axis is easy to
        // find.
        if (AllowMultiAxis && meter.Plottable != null)
            meter.Plottable.Axes.YAxis.FrameLineStyle.Width = 2;


        PlotControl.Refresh();
    }

    public void RemoveHighlightFromMeters()
    {
        foreach (var plottable in SelectedMeters.Select(x => x.Plottable))
        {
            if (plottable == null) continue;
            if (plottable is BarPlot b)
            {
                // Bars go back behind the lines, matching the order FillPlotAndTable sets up.
                PlotControl.Plot.MoveToBack(b);
                if (b.Bars.FirstOrDefault() is { FillColor: { } color }) b.Color = color.WithOpacity(1);
            }
            else if (plottable is Scatter s)
            {
                s.Color = s.Color.WithOpacity(1);
                s.LineWidth = 1;
            }
            // Resets the frame width that HighlightMeter may have widened.
            plottable.Axes.YAxis.FrameLineStyle.Width = 1;
        }
        PlotControl.Refresh();
    }
    #endregion
    #region statics

    protected static double ApplyOffset(double value, int meterCount, int count, double originalSize, double compressionFactor = 0.95)
    {
        // A single meter, or stacked bars, stays centered on its position.
        if (meterCount <= 1) return value;
        double size = originalSize / meterCount;
        double offset = (meterCount - 1) / 2.0;
        // Offsets are symmetric around the position. Example with 4 meters, size 1 and factor
        // 0.95: slots of 0.25, giving -0.35625, -0.11875, +0.11875 and +0.35625.
        double raw = (count - offset) * size * compressionFactor;

        return value + raw;
    }

    protected static double? GetScottPlotSize(AggregationLevel aggregationLevel)
    {
        // Slot width in days, because the date axis counts days. A month counts as 30 days and a
        // year as 365.
        return aggregationLevel switch
        {
            AggregationLevel.Hourly => 1.0 / 24,
            AggregationLevel.Daily => 1,
            AggregationLevel.Weekly => 7,
            AggregationLevel.Monthly => 30,
            AggregationLevel.Yearly => 365,
            _ => null,
        };
    }

    /// <summary>
    /// Produces 1-based ticks sized for the longest possible period: 24 hours a day, 744 hours a
    /// month (31×24), 8784 hours a year (366×24), 31 or 366 days, and 53 weeks.
    /// </summary>
    protected static Tick[] GetTicksForBar(AggregationLevel seslectedAggregationLevel, bool isMonthIteration, bool isDayIteration)
    {
        List<Tick> ticks = [];
        int start = 1;
        switch (seslectedAggregationLevel)
        {
            case AggregationLevel.Hourly:
                if (isDayIteration)
                {
                    for (int h = start; h <= 24; h++) ticks.Add(new(h, h.ToString()));
                }
                else if(isMonthIteration)
                {
                    for (int h = start; h <= 744; h++) ticks.Add(new(h, h.ToString()));
                }
                else
                {
                    for (int h = start; h <= 8784; h++) ticks.Add(new(h, h.ToString()));
                }
                return ticks.ToArray();
            case AggregationLevel.Daily:
                if(isMonthIteration)
                {
                    for (int d = start; d <= 31; d++) ticks.Add(new(d, d.ToString()));
                }
                else
                {
                    for (int d = start; d <= 366; d++) ticks.Add(new(d, d.ToString()));
                }
                return ticks.ToArray();
            case AggregationLevel.Weekly:
                for (int week = start; week <= 53; week++) ticks.Add(new(week, week.ToString()));
                return ticks.ToArray();
            case AggregationLevel.Monthly:
                // MonthNames has 13 entries with an empty last one, so 13 ticks are produced. The
                // empty header is skipped when the table columns are built.
                var monthNames = DateTimeFormatInfo.CurrentInfo.MonthNames;
                foreach (string monthName in monthNames)
                {
                    ticks.Add(new(start, monthName));
                    start++;
                }
                
                return ticks.ToArray();
            case AggregationLevel.Yearly:
                // One tick for each year number from 1 up to the current year.
                for (int year = start; year <= DateTime.Now.Year; year++) ticks.Add(new(year, year.ToString()));
                return ticks.ToArray();
            default:
                return ticks.ToArray();
        }
    }

    protected static Text CreateAndAddText(IPlotControl plotControl, Color foreColor, Color backColor, double value, Coordinates position, MeterBarWrapper meterBarWrapper, bool inversePlacement = false)
    {
        var dk = meterBarWrapper.MeterInstance.MeterBasis.BaseDataKonfig;
        string meterName = dk?.sName ?? "";
        string meterEinheit = dk?.Einheit ?? "";

        string meterDescription = meterBarWrapper.MeterInstance.SelectionDescription;
        string aggregationDescription = MeterInstance.GetAggregationDescriptor(meterBarWrapper.MeterInstance.AggregationLevel, AppSettings.Language == AppLanguage.English);
        // The time text is derived from the label's X position, which is a date or a 1-based index
        // depending on how the series was plotted.
        string timeDescription = MeterInstance.GetDateInstanceDescription(position.X, meterBarWrapper.MeterInstance);

        Text text = plotControl.Plot.Add.Text($"{meterName}:\n{meterDescription}\n{aggregationDescription}: {timeDescription} | {value:0.00} {meterEinheit}", position);
        text.LabelOffsetX = 0;

        if (inversePlacement)
        {
            // MiddleRight alignment with a negative offset puts the label to the left of the
            // point.
            text.Alignment = ScottPlot.Alignment.MiddleRight;
            text.LabelOffsetX = -6;
        }
        else
        {
            text.Alignment = ScottPlot.Alignment.MiddleLeft;
            text.LabelOffsetX = 6;
        }
        // The label uses the series' Y axis, so it sits at the right height when there are
        // multiple axes.
        if (meterBarWrapper.Plottable != null) text.Axes.YAxis = meterBarWrapper.Plottable.Axes.YAxis;

        text.LabelBorderRadius = 3;
        text.LabelStyle.Bold = true;
        text.LabelFontColor = foreColor;
        text.LabelBackgroundColor = backColor.WithOpacity(0.7);
        text.LabelFontSize = 9;
        text.LabelPixelPadding = new PixelPadding(4, 4, 2, 2);

        return text;
    }

    protected static Bar? TryGetBarUnderMouse(IPlottable plottable, Coordinates mouseLocation)
    {
        // Only bar series can be hit. The first bar whose rectangle contains the point, in axis
        // units, is returned.
        if (plottable is not BarPlot bp) return null;

        double x = mouseLocation.X;
        double y = mouseLocation.Y;
        var hoveredBar = bp.Bars.FirstOrDefault(bar => bar.Rect.Contains(x, y));
        return hoveredBar;
    }

    protected static DataPoint? TryGetScatterUnderMouse(IPlottable plottable, Plot plot, Coordinates mouseLocation)
    {
        if (plottable is not Scatter scatter) return null;

        // Finds the nearest point within one fifth of the data area's height, in pixels, measured
        // against the last render.
        return scatter.Data.GetNearest(mouseLocation, plot.LastRender, plot.LastRender.DataRect.LeftLine.Length / 5);
    }

    protected static void AddDefaultColumnsToDataTable(DataTable dataTable)
    {
        AddColumnToDataTable(dataTable, "Name");
        // The header text depends on the language setting at the moment the table is built.
        AddColumnToDataTable(dataTable, AppSettings.Language == AppLanguage.English ? "Unit" : "Einheit");
        AddColumnToDataTable(dataTable, AppSettings.Language == AppLanguage.English ? "Timesource" : "Zeitquelle");
    }

    protected static void AddColumnsToDataTable(DataTable dataTable, List<string> headers)
    {
        dataTable.Columns.Clear();
        AddDefaultColumnsToDataTable(dataTable);
        foreach (string header in headers) {
            // Empty headers, such as the 13th month name, get no column.
            if (header == string.Empty) continue;
            AddColumnToDataTable(dataTable, header);
        }
    }

    protected static void AddColumnsToDataTable(DataTable dataTable, double minDate, double maxDate, AggregationLevel aggregationLevel)
    {
        dataTable.Columns.Clear();
        // The inputs are OLE Automation dates, as stored in FetchingResult.Dates.
        DateTime iterator = DateTime.FromOADate(minDate);
        DateTime end = DateTime.FromOADate(maxDate);

        AddDefaultColumnsToDataTable(dataTable);
        switch (aggregationLevel)
        {
            case AggregationLevel.Hourly:
                for (; iterator <= end; iterator = iterator.AddHours(1))
                {
                    // "g" and "d" are the current culture's general date-time and short date
                    // formats.
                    string header = iterator.ToString("g");
                    AddColumnToDataTable(dataTable, header);
                }
                break;
            case AggregationLevel.Daily:
                for (; iterator <= end; iterator = iterator.AddDays(1))
                {
                    string header = iterator.ToString("d");
                    AddColumnToDataTable(dataTable, header);
                }
                break;
            case AggregationLevel.Weekly:
                for (; iterator <= end; iterator = iterator.AddDays(7))
                {
                    // Stepping 7 days from minDate gives one column per week, labeled as year and
                    // week number, with weeks starting Monday.
                    int weekOfYear = CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(
                    iterator, CalendarWeekRule.FirstDay, DayOfWeek.Monday);
                    AddColumnToDataTable(dataTable, $"{iterator.Year}: {weekOfYear}");
                }
                break;
            case AggregationLevel.Monthly:
                for (; iterator <= end; iterator = iterator.AddMonths(1))
                {
                    int index = iterator.Month - 1;
                    // A month name that cannot be read ends the header loop, leaving the columns
                    // built so far.
                    if (index < 0 || index > 12) return;
                    var item = CultureInfo.CurrentCulture.DateTimeFormat.MonthNames.GetValue(index);
                    if (item == null) return;
                    AddColumnToDataTable(dataTable, $"{(string)item} {iterator.Year}");
                }
                break;
            case AggregationLevel.Yearly:
                for (; iterator <= end; iterator = iterator.AddYears(1))
                {
                    string header = iterator.Year.ToString();
                    AddColumnToDataTable(dataTable, header);
                }
                break;
        }
    }

    protected static void AddColumnToDataTable(DataTable dataTable, string header)
    {
        // Header names must be unique within a table; DataColumnCollection.Add throws
        // DuplicateNameException for a repeated name.
        dataTable.Columns.Add(header);
    }

    /// <summary>
    /// The first three columns are name, unit and time source, and values start at column 3, or at
    /// firstColumn. Values without a matching column are dropped, and the values are rounded to 4
    /// decimals.
    /// </summary>
    protected static void AddRowToDataTable(DataTable dataTable, double[] values, string? name = null, string? unit = null, string? timesource = null, int firstColumn = 3)
    {
        DataRow row = dataTable.NewRow();

        row[0] = name ?? "";
        row[1] = unit ?? "";
        row[2] = timesource ?? "";
        // Example with firstColumn 5, 10 values and 8 columns: columns 5 to 7 receive values 0 to
        // 2.
        for (int i = firstColumn; i < values.Length + firstColumn; i++)
        if (row.Table.Columns.Count > i)
            row[i] = Math.Round(values[i - firstColumn], 4);

        dataTable.Rows.Add(row);
    }

    #endregion

    #region default_diagram plot generation

    /// <summary>
    /// Simple area chart of a sample distribution.
    /// </summary>
    protected void CreateStandardDeviationPlot()
    {
        // 2,000 values from ScottPlot's built-in sample generator.
        double[] sampleData = ScottPlot.SampleData.MaleHeights(2_000);

        var histogram = ScottPlot.Statistics.Histogram.WithBinCount(500, sampleData);
        var distribution = new ScottPlot.Statistics.ProbabilityDensity(sampleData);

        double[] curveXs = ScottPlot.Generate.Range(sampleData.Min(), sampleData.Max(), 1.0);
        // The density is summed at each histogram bin, and that sum scales the curve so its values
        // at the bins add up to 1.
        double histogramArea = histogram.Bins.Select(x => distribution.GetY(x, 1.0)).Sum();
        double[] curveYs = distribution.GetYs(curveXs, 1.0 / histogramArea);

        var distroCurve = StandardDeviationPlotControl.Plot.Add.ScatterLine(curveXs, curveYs);
        distroCurve.LineWidth = 2;
        distroCurve.LineColor = ScottPlot.Colors.Wheat;
        distroCurve.FillYBelow = true;
        distroCurve.FillYBelowColor = ScottPlot.Colors.Wheat.WithOpacity(0.40);
        // Common styling is applied after the curve is added, then the bottom axis is switched to
        // numeric ticks.
        ScottPlotViewModelBase.SetSimpleDiagramPlotStyle(StandardDeviationPlotControl);
        StandardDeviationPlotControl.Plot.Axes.NumericTicksBottom();
    }
    #endregion

    /// <summary>
    /// Stores a bool, int or string setting in the local storage
    /// </summary>
    /// <param name="ID"></param>
    /// <param name="value"></param>
    public void SettingPropertyChanged(string ID, object value)
    {

        // Only bool, int and string values are stored; any other type is silently ignored.
        switch (value)
        {
            case bool _:
                _LocalStorageService?.StoreBoolSetting(ID, (bool)value);
                break;
            case int _:
                _LocalStorageService?.StoreIntSetting(ID, (int)value);
                break;
            case string _:
                _LocalStorageService?.StoreStringSetting(ID, (string)value);
                break;
        }
    }

    protected void ShowGenericInformation(string english, string german)
    {
        // Information and success messages respect ShowInfoNotifications, while ShowGenericError
        // always shows.
        if (!AppSettings.ShowInfoNotifications) return;
        
        if (AppSettings.Language == AppLanguage.English)
         {
            // Headerless notification with an empty title, so only the message line shows.
            _NotificationService?.ShowInformation("", english, TextNotificationArgs.Headerless);
        }
         else _NotificationService?.ShowInformation("", german, TextNotificationArgs.Headerless);
    }

    protected void ShowGenericSuccess(string english, string german)
    {
        if (!AppSettings.ShowInfoNotifications) return;
       
        if (AppSettings.Language == AppLanguage.English)
         {
            _NotificationService?.ShowSuccess("", english, TextNotificationArgs.Headerless);
        }
         else _NotificationService?.ShowSuccess("", german, TextNotificationArgs.Headerless);
    }

    public void ShowGenericError(string english, string german)
    {
        // Errors ignore ShowInfoNotifications and only choose the language.
        if (AppSettings.Language == AppLanguage.English)
         {
            _NotificationService?.ShowError("", english, TextNotificationArgs.Headerless);
        }
         else _NotificationService?.ShowError("", german, TextNotificationArgs.Headerless);
    }
}
