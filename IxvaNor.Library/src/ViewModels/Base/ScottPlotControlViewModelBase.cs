/*
 * Abstract view-model base for a chart control that holds the shared state of one diagram:
 * chart-type flags, data configurations, formula instances, plot containers, per-signal visual
 * settings, date range, horizontal lines and popup flags. The constructor takes the chart-type
 * flags and services, and InitializeFromData then copies the remaining persisted settings from the
 * same DiagramData. PlotControl is created lazily through an abstract factory, and assigning a new
 * control moves event registration from the old control to the new one. The container event
 * handlers rewrite the matching SignalVisuals entry and then refresh or regenerate the plot.
 * Static helpers restyle a legend in layers: gauge builds on small diagram, which builds on the
 * default.
 */
#pragma warning disable CA1707, IDE0290, IDE0079, CA1056, CA1819, CA1859, WPF0011, VSTHRD100

using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using CommunityToolkit.Mvvm.Messaging.Messages;
using Microsoft.CodeAnalysis;
using Newtonsoft.Json;
using ScottPlot;
using ScottPlot.Plottables;
using GalreRio;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Drawing;
using SiMon_Classes;
using System.IO;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Services.Notifications;
using Enum = System.Enum;
using Color = System.Drawing.Color;
using System.Diagnostics.CodeAnalysis;

#nullable enable

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    #region general

    [ObservableProperty]
    private ILanguageProvider _LanguageProvider;

    public ScottPlot.Color FigureBackground { get; set; } = ScottPlot.Color.FromHex("#131519");
    public ScottPlot.Color DataBackground { get; set; } = ScottPlot.Color.FromHex("#262626");

    public ScottPlot.Color AxesColor { get; set; } = ScottPlot.Color.FromHex("#95b8bf");
    public ScottPlot.Color LegendBackground { get; set; } = ScottPlot.Color.FromHex("#736845");
    public ScottPlot.Color LegendForeground { get; set; } = ScottPlot.Color.FromHex("#1d1311");

    public bool IsViewerControl { get; set; } = false;

    [ObservableProperty]
    private bool _ShowInPopOut = true;
    [ObservableProperty]
    private double _Height = 400;
    [ObservableProperty]
    private string _Title = "";
    [ObservableProperty]
    private bool _IsSynchedX = true;
    [ObservableProperty]
    private bool _IsSynchedY = false;
    [ObservableProperty]
    private bool _FirstSetContentDone = false;
    [ObservableProperty]
    private bool _PopUpIsOpen = false;
    [ObservableProperty]
    private bool _IsMouseInsideDKsTab = false;
    [ObservableProperty]
    private bool _IsFrameless = false;
    [ObservableProperty]
    private double? _StaticYMin = null;
    [ObservableProperty]
    private double? _StaticYMax = null;
    [ObservableProperty]
    private bool _DraggingActive;
    [ObservableProperty]
    private bool _IsNotLast;
    [ObservableProperty]
    private bool _IsNotFirst;

    protected readonly IMessenger _Messenger;
    protected readonly IWebsocketSender _WebsocketSender;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ScottPlot.Color? _StoredColor = null;
    protected IxvaNor.Library.Models.Enums.ShowAxisMode _AxisVisible = IxvaNor.Library.Models.Enums.ShowAxisMode.None;
    protected CancellationTokenSource _TokenSource = new();
    protected IPlottable? _PlottableBeingDragged = null;

    /// <summary>
    /// Backing field for PlotControl; it stays null until the getter or setter first fills it
    /// through CreateEmptyPlotContol.
    /// </summary>
    private IPlotControl? _PlotControl;

    protected readonly ILocalStorageService _LocalStorageService;

    protected string _UsableYValueString = "";
    [ObservableProperty]
    private bool _InitDone = false;
    [ObservableProperty]
    private string _FormulaContent = "";

    [ObservableProperty]
    private DataContainer? _XAxisData = null;
    [ObservableProperty]
    private bool _HasCustomXData = false;

    [ObservableProperty]
    private ObservableCollection<FormulaInstance> _FormulaInstances = new();
    [ObservableProperty]
    private ObservableCollection<clsDataKonfig> _DataKonfigs = new();
    [ObservableProperty]
    private ObservableCollection<CsvImportData> _CsvData = new();
    [ObservableProperty]
    private ObservableCollection<clsDataKonfig> _NoValuesDKs = new();
    [ObservableProperty]
    private ObservableCollection<SignalPlotContainer> _SignalPlots = new();
    [ObservableProperty]
    private ObservableCollection<StackedLinePlotContainer> _StackedLinePlots = new();
    [ObservableProperty]
    private ObservableCollection<BarPlotContainer> _BarPlots = new();
    [ObservableProperty]
    private ObservableCollection<ScatterPlotContainer> _ScatterPlots = new();
    /// <summary>
    /// Filled by InitializeFromData, with one HorizontalLine per stored Y value.
    /// </summary>
    [ObservableProperty]
    private List<HorizontalLine> _Lines = new();
    protected Dictionary<string, LinePlot> _LinearRegressions = new();

    [ObservableProperty]
    private INotificationManagerService? _NotificationService;

    /// <summary>
    /// Keyed by a plottable's legend text; the tuple holds the colour, the visibility and the
    /// linear-regression flag. The container handlers use the indexer getter, so an entry for that
    /// legend text must already exist, or Dictionary throws KeyNotFoundException.
    /// </summary>
    [ObservableProperty]
    private Dictionary<string, (Color Color, bool Visibility, bool Linear)> _SignalVisuals = new();

    /// <summary>
    /// Starts with empty strings and zero numbers until real statistics are assigned.
    /// </summary>
    [ObservableProperty]
    private ScottPlotControlViewModelBase.DataStats _DataStatistics = new ScottPlotControlViewModelBase.DataStats("", 0, 0, 0, 0, "");

    [ObservableProperty]
    private bool _IsLineChart;
    [ObservableProperty]
    private bool _IsBarChart;
    [ObservableProperty]
    private bool _IsStackedLineChart;
    [ObservableProperty]
    private bool _IsScatterChart;
    [ObservableProperty]
    private bool _IsHighPerformanceStacked;
    [ObservableProperty]
    private DiagramDateWrapper _DateFrom = DiagramDateWrapper.DefaultFrom;
    [ObservableProperty]
    private DiagramDateWrapper _DateTo = DiagramDateWrapper.DefaultTo;
    /// <summary>
    /// Set once in the constructor from AppSettings.DataListIsLeft: 0 when the list is on the left,
    /// otherwise 2.
    /// </summary>
    [ObservableProperty]
    private int _DataColumn;

    protected DateTime? _EvaluatedFromDate;
    protected DateTime? _EvaluatedToDate;
    #endregion

    #region formulaTemplateSelection

    protected TaskCompletionSource<string> _VariableSelectionContinued = new();

    [ObservableProperty]
    private FormulaTemplate? _CurrentSelectionTemplate = null;
    [ObservableProperty]
    private bool _VariableSelectionVisibility = false;
    [ObservableProperty]
    private string _CurrentVariable = "";
    #endregion

    #region ColorChange

    [ObservableProperty]
    private bool _ColorSelectionVisibility = false;
    [ObservableProperty]
    private IPlotContainer? _CurrentColorSelectedContainer = null;
    [ObservableProperty]
    private SignalPlotContainer? _CurrentColorSelectedSignal = null;
    [ObservableProperty]
    private StackedLinePlotContainer? _CurrentColorSelectedStackedLine = null;
    [ObservableProperty]
    private BarPlotContainer? _CurrentColorSelectedBar = null;
    [ObservableProperty]
    private ScatterPlotContainer? _CurrentColorSelectedScatter = null;
    #endregion ColorChange

    #region Path Finding
    [ObservableProperty]
    private ScottPlot.Plottables.Crosshair _HighlightedPoint = new();
    [ObservableProperty]
    private string _HighlightedDKString = "";

    [ObservableProperty]
    private string _LineYValue = "";
    [ObservableProperty]
    private double _HighlightBorderOpacity = 0.6;
    [ObservableProperty]
    private double _HighlightXBorderOpacity = 0.6;

    #endregion Path Finding



    #region stuffForModifierWind

    [ObservableProperty]
    private bool _LinePositionPopupIsOpen = false;
    [ObservableProperty]
    private string _LinePositionText = "0";
    [ObservableProperty]
    private HorizontalLine? _LineToChange = null;

    protected Coordinates? _FirstRightClickPosition = null;
    protected HorizontalSpan? _HorizontalSpan = null;
    protected bool _FirstStepOpen = false;

    [ObservableProperty]
    private bool _LinearRegressionPopupIsOpen = false;

    #endregion


    #region keyStates

    [ObservableProperty]
    private bool _CtrlPressed = false;
    [ObservableProperty]
    private bool _FreeInteractionActive = false;

    #endregion

    #region popUpControl

    [ObservableProperty]
    private bool _TimeSpanPickerIsOpen = false;

    /// <summary>
    /// The toolkit generates RegeneratingCommand from this method; it always passes true as
    /// RegeneratePlot's second argument and forwards only the notification choice, so derived
    /// classes may override it.
    /// </summary>
    [RelayCommand]
    public virtual async Task Regenerating(bool showNotification = true)
    {
        await RegeneratePlot(showNotification, true);
    }
    #endregion popUpControl

    /// <summary>
    /// Chart-type flags are written to the backing fields, so no change notifications fire during
    /// construction, while LanguageProvider and NotificationService go through their generated
    /// setters; the other diagram settings arrive later through InitializeFromData.
    /// </summary>
    protected ScottPlotControlViewModelBase(clsCacheBase cache, IWebsocketSender sender, DiagramData data, ILanguageProvider languageProvider, ILocalStorageService localStorageService, INotificationManagerService notificationService, IMessenger messenger)
    {
        Cache = cache;

        _Messenger = messenger;
        _WebsocketSender = sender;

        _IsLineChart = data.IsLineChart;
        _IsBarChart = data.IsBarChart;
        _IsStackedLineChart = data.IsStackedLineChart;
        _IsScatterChart = data.IsScatterChart;
        _IsHighPerformanceStacked = data.IsHighPerformanceStacked;

        LanguageProvider = languageProvider;

        NotificationService = notificationService;

        _LocalStorageService = localStorageService;

        // Example: with DataListIsLeft true, DataColumn is 0; with it false, DataColumn is 2.
        DataColumn = AppSettings.DataListIsLeft ? 0 : 2;
    }


    public clsCacheBase Cache { get; }

    /// <summary>
    /// Never returns null: the first read builds an empty control through the abstract factory.
    /// </summary>
    public IPlotControl PlotControl
    {
        get
        {
            _PlotControl ??= CreateEmptyPlotContol();
            return _PlotControl;
        }
        set
        {
            // An empty control is created first if none exists yet, so UnregisterPlotEvents always
            // receives a control; after the swap, events are registered only on the new value.
            _PlotControl ??= CreateEmptyPlotContol();
            UnregisterPlotEvents(_PlotControl);
            _PlotControl = value;
            RegisterPlotEvents(_PlotControl);
        }
    }


    /// <summary>
    /// Collection and dictionary properties take data's own instances by reference, so later edits
    /// through this view model are visible in data and the other way round; the dates are parsed
    /// from data's strings through DateHandler.
    /// </summary>
    public void InitializeFromData(DiagramData data)
    {
        IsSynchedX = data.IsSynchedX;
        IsSynchedY = data.IsSynchedY;
        DataKonfigs = data.DataKonfigs;
        FormulaInstances = data.FormulaInstances;
        CsvData = data.CsvImportData;
        SignalVisuals = data.SignalVisuals;
        XAxisData = data.XAxisData;
        Title = data.Title;
        DateFrom = DateHandler.GetFromDateFromString(data.FromDateString);
        DateTo = DateHandler.GetToDateFromString(data.ToDateString);
        Height = data.Height;

        // Lines are appended to the existing list, not replaced, so calling this twice yields
        // duplicate lines; List.Add also raises no change notification.
        foreach (double yValue in data.LineYValues)
        {
            Lines.Add(new HorizontalLine { Y = yValue });
        }
    }

    [CommunityToolkit.Mvvm.Input.RelayCommand]
    protected abstract void CopyToClipboard();

    protected abstract void OpenInNewWindow();

    /// <summary>
    /// Handles a colour change from a plot container: plottables without legend text are ignored,
    /// and otherwise only the colour part of the SignalVisuals entry changes, converted to
    /// System.Drawing.Color, while visibility and the regression flag stay as they were.
    /// </summary>
    protected void Container_CustomColorChanged(object sender, ContainerColorChangedEventArgs e)
    {
        if (e.Plottable is not IHasLegendText legendItem) return;

        (Color color, bool isVisible, bool hasLR) currentVisual = SignalVisuals[legendItem.LegendText];

        SignalVisuals[legendItem.LegendText] = (ColorProvider.ConvertScottPlotToDrawing(e.NewColor), currentVisual.isVisible, currentVisual.hasLR);
        
        // Redraws so the new colour shows at once.
        RefreshPlot(true);
    }
    /// <summary>
    /// Async void because it is an event handler. It keeps the colour and regression flag and
    /// stores the new visibility from e.Value.
    /// </summary>
    protected async void Container_VisChanged(object sender, ContainerBoolChangedEventArgs e)
    {
        IPlottable plottable = e.Plottable;

        if (plottable is not IHasLegendText legendItem) return;

        (Color color, bool isVisible, bool hasLR) currentVisual = SignalVisuals[legendItem.LegendText];

        SignalVisuals[legendItem.LegendText] = (currentVisual.color, e.Value, currentVisual.hasLR);

        // Only stacked line charts regenerate, silently and with the second flag false, before the
        // refresh; other chart types only refresh.
        if (IsStackedLineChart) await RegeneratePlot(false, false);

        RefreshPlot(true);
    }

    /// <summary>
    /// Only stores the new regression flag in SignalVisuals; unlike the colour and visibility
    /// handlers, it triggers no refresh or regeneration.
    /// </summary>
    protected void Container_HasLinearRegressionChanged(object sender, ContainerBoolChangedEventArgs e)
    {
        if (e.Plottable is not IHasLegendText legendItem) return;

        (Color color, bool isVisible, bool hasLR) currentVisual = SignalVisuals[legendItem.LegendText];

        SignalVisuals[legendItem.LegendText] = (currentVisual.color, currentVisual.isVisible, e.Value);
    }

    /// <summary>
    /// Reset the legend to look like Default
    /// </summary>
    public static void ResetLegendToDefaultForGauge(IPlotControl plotControl, ScottPlot.Color? foreground = null, ScottPlot.Color? background = null)
    {
        // Without arguments, the gauge legend gets the same default colours as the small-diagram
        // legend; the fallbacks are repeated here so that non-null values are passed on.
        foreground ??= ScottPlot.Color.FromHex("#736845");
        background ??= ScottPlot.Color.FromHex("#1d1311");

        // The small-diagram styling runs first, and the two lines below override its alignment and
        // background.
        ResetLegendToDefaultForSmallDiagram(plotControl, foreground, background);

        // Moves the legend to the upper right and keeps the chosen background colour at 80 %
        // opacity, so the plot stays partly visible behind it.
        plotControl.Plot.Legend.Alignment = Alignment.UpperRight;
        plotControl.Plot.Legend.BackgroundColor = plotControl.Plot.Legend.BackgroundColor.WithOpacity(0.8);
    }
    /// <summary>
    /// Adds a 3-pixel margin and padding on top of the default styling, for compact diagrams.
    /// </summary>
    public static void ResetLegendToDefaultForSmallDiagram(IPlotControl plotControl, ScottPlot.Color? foreground = null, ScottPlot.Color? background = null)
    {
        foreground ??= ScottPlot.Color.FromHex("#736845");
        background ??= ScottPlot.Color.FromHex("#1d1311");

        // The null-coalescing assignments above ensure .Value cannot throw here.
        ResetLegendToDefault(plotControl, foreground.Value, background.Value);
        plotControl.Plot.Legend.Margin = new PixelPadding(3);
        plotControl.Plot.Legend.Padding = new PixelPadding(3);
    }

    /// <summary>
    /// Base layer of the legend styling: upper-left alignment with the given colours; the two
    /// wrappers above adjust it afterwards.
    /// </summary>
    public static void ResetLegendToDefault(IPlotControl plotControl, ScottPlot.Color foreground, ScottPlot.Color background)
    {
        plotControl.Plot.Legend.Alignment = Alignment.UpperLeft;
        plotControl.Plot.Legend.BackgroundColor = background;
        plotControl.Plot.Legend.FontColor = foreground;
    }

    /// <summary>
    /// Called by the PlotControl setter on the outgoing control, before the new control is stored.
    /// </summary>
    public abstract void UnregisterPlotEvents(IPlotControl plotControl);
    /// <summary>
    /// Called by the PlotControl setter on the incoming control, after it is stored.
    /// </summary>
    public abstract void RegisterPlotEvents(IPlotControl plotControl);

    /// <summary>
    /// Factory called lazily by PlotControl whenever the backing field is still null.
    /// </summary>
    protected abstract IPlotControl CreateEmptyPlotContol();
    protected abstract void GoNextIf(string matchingID);
}

#pragma warning restore CA1707, IDE0290, IDE0079, CA1056, CA1819, CA1859, WPF0011, VSTHRD100
