/*
 * Manages the data sources drawn on a ScottPlot chart: device data configurations, formula
 * instances and CSV imports, one of which may serve as the x axis. RegeneratePlot checks the
 * from/to dates, clears the plot, then calls RegenerateData. That runs AddAndFetch for each
 * source, which fetches values through the DataHandler singleton and has CreateContainer build a
 * container for the active chart type. All of these methods share the source lists, the
 * SignalVisuals colour and visibility table keyed by source name, the evaluated from/to dates and
 * _TokenSource. The AddData overloads only register sources; nothing is drawn until a regenerate
 * or single fetch runs.
 */
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.Plottables;
using SiMon_Classes;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using SiMon_Logging;
using IxvaNor.Library.Events;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.Services;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    [RelayCommand]
    protected void OpenDKSelection(bool overwriteAll = false)
    {
        // While _FirstStepOpen is set, the button adds example data instead of opening the
        // selection panel.
        if (_FirstStepOpen)
        {
            AddExampleData();
        }
        else
        {
            _Messenger.Send(new OpenDkPanelMessage(false));
            RaiseAddDkPressedEvent();
        }
    }

    [RelayCommand]
    protected async Task RemoveAll()
    {
        // Names are collected from all four lists so that every plottable kind can be removed for
        // every known source, whatever chart type is active.
        var names = DataKonfigs.Select(x => x.sName)
                               .Concat(NoValuesDKs.Select(x => x.sName))
                               .Concat(FormulaInstances.Select(x => x.Name))
                               .Concat(CsvData.Select(x => x.Name));

        foreach (var name in names)
        {
            RemoveSignal(name);
            RemoveBar(name);
            // The false argument is passed to RemoveStackedLine for each name; the stacked lines
            // are awaited one by one, inside the loop.
            await RemoveStackedLine(name, false);
            RemoveScatter(name);
        }

        // The lists are cleared only after the loop, because the names sequence is read lazily
        // from these same lists.
        DataKonfigs.Clear();
        NoValuesDKs.Clear();
        FormulaInstances.Clear();
        CsvData.Clear();
    }

    [RelayCommand]
    protected void ToggleLegendVis()
    {
        PlotControl.Plot.Legend.IsVisible = !PlotControl.Plot.Legend.IsVisible;
    }

    public event OpenDkContextMenu DkContextMenuOpen;

    /// <summary>
    /// Wraps the clicked container in PlotContainerEventArgs and raises the event only if a handler
    /// is attached.
    /// </summary>
    protected void OpenDkContextMenuEvent(IPlotContainer plotContainer)
    {
        DkContextMenuOpen?.Invoke(this, new PlotContainerEventArgs(plotContainer));
    }

    /// <summary>
    /// Deletes all exiting signal / stacked / bar plots and regenerates them / requests the data again
    /// </summary>
    /// <returns>async task</returns>
    public async Task RegeneratePlot(bool showNotification = true, bool reevaluateFromToValues = true)
    {
        // An invalid date range or a caught exception still passes through finally, so the token
        // source is disposed, the busy overlay is closed and InitDone is set back to true.
        try
        {
            // buffering cancel delegate for Dialoghost
            _TokenSource = new CancellationTokenSource();
            var message = new BusyMessage(true, "Requesting Data");
            // The busy message is given a delegate that cancels _TokenSource, so the busy dialog
            // can stop the fetches that receive its token.
            message.SetCancellable(() => _TokenSource.Cancel());

            _Messenger.Send(message);
            InitDone = false;

            var validFromToDates = true;
            // When reevaluation is skipped, the dates already in _EvaluatedFromDate and
            // _EvaluatedToDate are kept and the range counts as valid.
            if (reevaluateFromToValues)
                validFromToDates = ReevaluateFromToDate();
            if (!validFromToDates)
            {
                ShowFromToDatesNotValidNotification();
                return;
            }

            // ResetPlot removes every plottable and container, and the axis style is applied
            // before any data is added back.
            ResetPlot();EvaluteAxisSettings();
            await RegenerateData(_TokenSource.Token);

            // Stacking runs only after every series exists, because it works over all the stacked
            // plottables together.
            if (IsStackedLineChart)
                StackUpPlottables();

            // Constants and regression lines are rebuilt after the data, since ResetPlot cleared
            // them from the plot as well.
            RegenerateConstants();
            RegenerateLinearRegressionLines(true);

            AutoScalePlot();
            AutoSetLegend();
            RefreshPlot(true);

            ShowRegenNotification(showNotification);
        }
        catch(Exception ex)
        {
            ShowGenericError("Regenerating plot data: " + ex.Message, "Diagramm daten neu generieren: " + ex.Message);
            return;
        }
        finally
        {
            _TokenSource.Dispose();
            _Messenger.Send(new BusyMessage(false, "Requesting Data"));
            InitDone = true;
        }
    }
    /// <summary>
    /// Fetches a single Datarow. Since there does not exist a use case where you would 
    /// need the fromto Evaluation, this is currently protected.
    /// Wich should prevent errors since the case is currently not considered in the code bevore addAndFetch
    /// </summary>
    /// <param name="name">Signal name, possibly image name in the future</param>
    [RelayCommand]
    protected async Task FetchAndAddSingleDk(string name)
    {
        try
        {
            // buffering cancel delegate for Dialoghost
            _TokenSource = new CancellationTokenSource();
            var message = new BusyMessage(true, "Requesting Data");
            message.SetCancellable(() => _TokenSource.Cancel());
            _Messenger.Send(message);

            // The loop keeps the last value it enumerates from the cache dictionary; the name
            // argument is used only for the fetch and the container label.
            clsDataKonfig dataKonfig = null!;
            foreach (var dk in Cache.NewDKCacheDictionary)
                dataKonfig = dk.Value;
            // Returning inside the try still runs finally, which closes the busy overlay.
            if (dataKonfig == null)
                return;

            // The dates are always reevaluated here; unlike RegeneratePlot, nothing is reset, so
            // the new series is added to the plot as it stands.
            if (!ReevaluateFromToDate())
            {
                ShowFromToDatesNotValidNotification();
                return;
            }

            await AddAndFetch(name, _TokenSource.Token, dataKonfig);
            
            AutoScalePlot();
            AutoSetLegend();
            RefreshPlot(true);
        }
        catch(Exception ex)
        {
            ShowGenericError("Fetching single datarow: " + ex.Message, "Einzelne Datenreihe abrufen: " + ex.Message);
            return;
        }
        finally
        {
            _TokenSource.Dispose();
            _Messenger.Send(new BusyMessage(false, "Requesting Data"));  
        }
    }

    /// <summary>
    /// Puts a data configuration in DataKonfigs, or makes it the x axis source when asXReplace is
    /// set, then registers it with the DataHandler under its sName. A second configuration with the
    /// same sName is not added to the list, but it is still passed to TryAddSource.
    /// </summary>
    public void AddData(clsDataKonfig dk, bool asXReplace = false)
    {
        var dh = DataHandler.GetInstance(NotificationService);
        if (dk == null) return;

        var existing = DataKonfigs.FirstOrDefault(x => x?.sName == dk.sName);
        if (existing == null && !asXReplace)
        {
            // If the x axis currently comes from this configuration, it is released from the axis
            // before it goes back into the series list.
            if (XAxisData != null && XAxisData.AmIThisSource(dk))
                RemoveXData();

            DataKonfigs.Add(dk);
        }

        if (asXReplace)
        {
            // When the source is already listed, the listed instance is moved out of DataKonfigs
            // and used as the x axis; otherwise the passed instance is used directly.
            if (existing == null) existing = dk;
            else DataKonfigs.Remove(existing);

            ReplaceXDataWithNew(new DataContainer(existing));
        }

        // The notification is shown only when TryAddSource returns true.
        if (dh.TryAddSource(dk, dk.sName))
            ShowAddDkNotification();
    }
    /// <summary>
    /// Same steps as the data configuration overload, applied to FormulaInstances and keyed by
    /// Name.
    /// </summary>
    public void AddData(FormulaInstance formula, bool asXReplace = false)
    {
        var dh = DataHandler.GetInstance(NotificationService);
        if (formula == null) return;

        var existing = FormulaInstances.FirstOrDefault(x => x?.Name == formula.Name);
        if (existing == null && !asXReplace)
        {
            if (XAxisData != null && XAxisData.AmIThisSource(formula))
                RemoveXData();

            FormulaInstances.Add(formula);
        }

        if (asXReplace)
        {
            if (existing == null) existing = formula;
            else FormulaInstances.Remove(existing);

            ReplaceXDataWithNew(new DataContainer(existing));
        }

        if (dh.TryAddSource(formula, formula.Name))
            ShowAddFormulaNotification();
    }
    /// <summary>
    /// Same steps as the data configuration overload, applied to CsvData and keyed by Name.
    /// </summary>
    public void AddData(CsvImportData csvData, bool asXReplace = false)
    {
        var dh = DataHandler.GetInstance(NotificationService);
        if (csvData == null) return;

        var existing = CsvData.FirstOrDefault(x => x?.Name == csvData.Name);
        if (existing == null && !asXReplace)
        {
            if (XAxisData != null && XAxisData.AmIThisSource(csvData))
                RemoveXData();

            CsvData.Add(csvData);
        }

        if (asXReplace)
        {
            if (existing == null) existing = csvData;
            else CsvData.Remove(existing);

            ReplaceXDataWithNew(new DataContainer(existing));
        }

        if (dh.TryAddSource(csvData, csvData.Name))
            ShowAddCsvNotification();
    }
    /// <summary>
    /// Sets a new x axis source and returns the previous one to its own list, so it is drawn as a
    /// normal series again. Example: the x axis is configuration "A" and CSV "B" is chosen, so "A"
    /// goes back into DataKonfigs and XAxisData becomes "B".
    /// </summary>
    protected void ReplaceXDataWithNew(DataContainer dataContainer)
    {
        // save the old data
        var previousSource = XAxisData?.GetDataSource();
        var newName = dataContainer.GetName() ?? "";

        // reset back the old data
        if (previousSource is clsDataKonfig oldDk && oldDk.sName != newName)
            DataKonfigs.Add(oldDk);
        else if (previousSource is CsvImportData oldCsv && oldCsv.Name != newName)
            CsvData.Add(oldCsv);
        else if (previousSource is FormulaInstance oldFormula && oldFormula.Name != newName)
            FormulaInstances.Add(oldFormula);
        else
        {
            // This branch is reached when the previous source has the same name as the new one, or
            // has none of the three types. Only the same-name case shows the notice, and XAxisData
            // is still replaced below.
            if (previousSource is clsDataKonfig ||
                previousSource is CsvImportData ||
                previousSource is FormulaInstance)
            {
                ShowGenericInformation("This data source is already the x axis", "Diese Datenquelle ist bereits die X-Achse");
            }
        }

        XAxisData = dataContainer;
        // Choosing an x axis source always switches the chart to scatter mode.
        IsScatterChart = true;
    }
    protected void RemoveXData()
    {
        XAxisData = null;
    }

    protected async Task RegenerateData(CancellationToken token)
    {
        // Sources are fetched one at a time in a fixed order: configurations, then formulas, then
        // CSV imports. Each one gets the same cancellation token.
        foreach (var dk in DataKonfigs)
            await AddAndFetch(dk.sName, token, dk);

        foreach (var formula in FormulaInstances)
            await AddAndFetch(formula.Name, token, csvImportData: null, formula: formula);

        foreach (var data in CsvData)
            await AddAndFetch(data.Name, token, csvImportData: data);
    }
    /// <summary>
    /// Fetches the values for one source over the evaluated date range and adds a container for it.
    /// Returns false when a configuration or formula has no data, and true otherwise.
    /// </summary>
    protected async Task<bool> AddAndFetch(string name, CancellationToken token, clsDataKonfig? dk = null, FormulaInstance? formula = null, CsvImportData? csvImportData = null)
    {
        var dataHandler = DataHandler.GetInstance(NotificationService);

        // The dates are computed lazily only when unset, so repeated calls in one regeneration use
        // one shared range until ReevaluateFromToDate runs again.
        if (!_EvaluatedFromDate.HasValue)
        {
            _EvaluatedFromDate = CalculateFromDate();
        }
        if (!_EvaluatedToDate.HasValue)
        {
            _EvaluatedToDate = CalculateToDate();
        }

        // All three source arguments are handed to the data handler under the same name before the
        // time span for that name is requested.
        dataHandler.TryAddSource(csvImportData, name);
        dataHandler.TryAddSource(dk, name);
        dataHandler.TryAddSource(formula, name);
        var result = await dataHandler.TryGetTimeSpan(name, _EvaluatedFromDate!.Value, _EvaluatedToDate!.Value, _WebsocketSender , _Messenger, token, true);

        if (!result.HasData)
        {
            // A CSV import holds its own Xs and Ys, so it is drawn even when the fetch returns
            // nothing.
            if(csvImportData != null)
            {
                await CreateContainer(csvImportData);
                return true;
            }

            // A source without data still gets a SignalVisuals entry with a fresh colour. This
            // keeps its colour and visibility stable for later regenerations. The tuple comes back
            // as default when the lookup fails, and its fields are filled in before it is stored.
            if (!SignalVisuals.TryGetValue(name, out var visualSettings))
            {
                visualSettings.Color = IxvaNor.Library.Services.ColorProvider.ConvertScottPlotToDrawing(IxvaNor.Library.Services.ColorProvider.GetInstance().GetColor(this));
                visualSettings.Visibility = true;
                visualSettings.Linear = false;
                SignalVisuals.Add(name, visualSettings);
            }

            // Configurations that returned no values are collected in NoValuesDKs; formulas
            // without data are not recorded anywhere.
            if(dk != null)
                NoValuesDKs.Add(dk);

            return false;
        }

        if(dk != null) await CreateContainer(dk, result.Values, result.Dates);
        if(formula != null) await CreateContainer(formula, result);
        // The CSV container is built from the import's own arrays, not from the fetched result.
        if(csvImportData != null) await CreateContainer(csvImportData);

        return true;
    }

    protected async Task CreateContainer(CsvImportData csvImportData)
    {
        // The chart type flags are checked in a fixed order: line, bar, stacked, then scatter. The
        // first true flag decides the container kind, and if none is set nothing is added.
        if (IsLineChart)
            SignalPlots.Add(CreateSignalContainer(csvImportData));
        else if (IsBarChart)
            BarPlots.Add(CreateBarContainer(csvImportData));
        else if (IsStackedLineChart)
            StackedLinePlots.Add(CreateStackedLineContainer(csvImportData));
        else if (IsScatterChart)
            ScatterPlots.Add(await CreateScatterPlotContainer(csvImportData));
    }
    protected async Task CreateContainer(clsDataKonfig dk, double[] values, double[] dates)
    {
        if (IsLineChart)
            SignalPlots.Add(CreateSignalContainer(dk, values, dates));
        else if (IsBarChart)
            BarPlots.Add(CreateBarContainer(dk, values, dates));
        else if (IsStackedLineChart)
            StackedLinePlots.Add(CreateStackedLineContainer(dk, values, dates));
        else if (IsScatterChart)
            ScatterPlots.Add(await CreateScatterPlotContainer(dk, values, dates));
    }
    protected async Task CreateContainer(FormulaInstance formula, FetchingResult fetchingResult)
    {
        if (IsLineChart)
            SignalPlots.Add(CreateSignalContainer(formula, fetchingResult));
        else if (IsBarChart)
            BarPlots.Add(CreateBarContainer(formula, fetchingResult));
        else if (IsStackedLineChart)
            StackedLinePlots.Add(CreateStackedLineContainer(formula, fetchingResult));
        else if (IsScatterChart)
            ScatterPlots.Add(await CreateScatterPlotContainer(formula, fetchingResult));
    }

    /// <summary>
    /// Applies the default axis style with a flag that depends on whether an x axis source is set,
    /// redraws without the flag set, and returns the current x axis source or null.
    /// </summary>
    protected object EvaluteAxisSettings()
    {
        if(XAxisData == null)
            ScottPlotViewModelBase.SetDefaultAxisStyle(PlotControl, FigureBackground, DataBackground, AxesColor, true, IsFrameless, StaticYMin, StaticYMax);
        else ScottPlotViewModelBase.SetDefaultAxisStyle(PlotControl, FigureBackground, DataBackground, AxesColor, false, IsFrameless, StaticYMin, StaticYMax);

        RefreshPlot(false);
        return XAxisData?.GetDataSource();
    }
    /// <summary>
    /// Adds a step-style random walk over 100 consecutive days as a demo series, named in the app
    /// language. It is added at most once per diagram, and the check compares legend texts.
    /// </summary>
    protected void AddExampleData()
    {
        var name = "Example data";
        if (AppSettings.Language == AppLanguage.Deutsch)
            name = "Beispiel Daten";

        if (SignalPlots.Any(x => (x.Plottable as IHasLegendText)?.LegendText == name))
        {
            ShowGenericError("Example data has already been added to this diagram",
                             "Beispiel Daten wurden bereits zu diesem Diagramm hinzugefügt");
            return;
        }

        var dataX = Generate.ConsecutiveDays(100, 2023, 1, 1);
        var dataY = Generate.RandomWalk(dataX.Length, 1, 0);
        var signal = PlotControl.Plot.Add.SignalXY(dataX, dataY);
        signal.LineWidth = 1;
        signal.MarkerSize = 0;
        signal.LegendText = name;
        signal.ConnectStyle = ConnectStyle.StepHorizontal;

        var marker = PlotControl.Plot.Add.Marker(0, 0, MarkerShape.FilledCircle, 10);
        marker.IsVisible = false;

        // Only the colour-change handler is attached here, and Xs is not set on this container.
        var container = new SignalPlotContainer(signal, marker, signal.Color, true, false, "", "");
        container.CustomColorChanged += Container_CustomColorChanged;
        container.Ys = dataY;
        SignalPlots.Add(container);
        // The example series is entered in SignalVisuals under its legend text, like a fetched
        // series, so ResetPlot treats its colour as taken.
        SignalVisuals.Add(signal.LegendText, (ColorProvider.ConvertScottPlotToDrawing(signal.Color), true, false));

        PlotControl.Refresh();
        PlotControl.Plot.Axes.AutoScale();
        GoNextIf(Title + "Step01Dia");
    }

    /// <summary>
    /// Recomputes both dates unconditionally. Equal dates count as valid, and only a from date
    /// later than the to date returns false.
    /// </summary>
    protected bool ReevaluateFromToDate()
    {
        _EvaluatedFromDate = CalculateFromDate();
        _EvaluatedToDate = CalculateToDate();

        // exit at from > to dates
        if (_EvaluatedFromDate > _EvaluatedToDate)
            return false;

        return true;
    }

    protected DateTime CalculateFromDate() => DateHandler.CalculateDate(DateFrom);
    protected DateTime CalculateToDate() => DateHandler.CalculateDate(DateTo);

    protected void ResetPlot()
    {
        // Colours already assigned in SignalVisuals are reported to the ColorProvider as
        // unavailable, so new series get different colours. SignalVisuals itself is kept, so
        // colour and visibility survive a regeneration.
        var colors = SignalVisuals.Values.Select(x => x.Color).ToList();
        ColorProvider.GetInstance().SetNotAvailableColors(this, colors);

        // Plot.Clear removes every plottable, including the highlighting line, which is added
        // again below.
        PlotControl.Plot.Clear();
        PlotControl.Plot.ScaleFactor = PlotControl.DisplayScale;
        SignalPlots.Clear();
        BarPlots.Clear();
        StackedLinePlots.Clear();
        ScatterPlots.Clear();
        NoValuesDKs.Clear();

        // The interaction mode and legend are reapplied after the clear so that they match the
        // current settings.
        HighlightedPoint = AddHighlightingLine();
        EvaluateInteraction(FreeInteractionActive);
        
        ResetLegendToDefault(PlotControl, LegendForeground, LegendBackground);
        SetMenuDefault();
    }

    protected SignalPlotContainer CreateSignalContainer(clsDataKonfig dk, double[] values, double[] dates)
    {
        return CreateSignalContainer(dk.sName, dk.bez, dk.Einheit, values, dates);
    }
    protected SignalPlotContainer CreateSignalContainer(FormulaInstance formula, FetchingResult fetchingResult)
    {
        // A formula has no separate description or unit, so its name serves as the description and
        // the unit is empty.
        return CreateSignalContainer(formula.Name, formula.Name, "", fetchingResult.Values, fetchingResult.Dates);
    }
    protected SignalPlotContainer CreateSignalContainer(CsvImportData data)
    {
        return CreateSignalContainer(data.Name, data.Description, data.Unit, data.Ys, data.Xs);
    }
    /// <summary>
    /// Creates a step-style SignalXY with the fetched dates as x values, plus a hidden marker. Both
    /// are added to the plot straight away, and the container's colour, visibility and linear flag
    /// are taken from SignalVisuals. Example: for a name not yet in SignalVisuals, a new colour is
    /// drawn, the series starts visible and non-linear, and that entry is stored.
    /// </summary>
    protected SignalPlotContainer CreateSignalContainer(string name, string description, string unit, double[] values, double[] dates)
    {
        if (!SignalVisuals.TryGetValue(name, out var visualTriple))
        {
            visualTriple.Color = IxvaNor.Library.Services.ColorProvider.ConvertScottPlotToDrawing(IxvaNor.Library.Services.ColorProvider.GetInstance().GetColor(this));
            visualTriple.Visibility = true;
            visualTriple.Linear = false;
            SignalVisuals.Add(name, visualTriple);
        }

        var signal = PlotControl.Plot.Add.SignalXY(dates, values, color: ColorProvider.ConvertDrawingToScottPlot(visualTriple.Color));
        signal.IsVisible = visualTriple.Visibility;
        signal.LineWidth = 1;
        signal.MarkerSize = 0;
        signal.LegendText = name;
        signal.ConnectStyle = ConnectStyle.StepHorizontal;

        Marker marker = PlotControl.Plot.Add.Marker(0, 0, MarkerShape.FilledCircle, 10);
        marker.IsVisible = false;

        var container = new SignalPlotContainer(signal, marker, ColorProvider.ConvertDrawingToScottPlot(visualTriple.Color), visualTriple.Visibility, visualTriple.Linear, unit, description);
        // When the description is empty or whitespace, the container label falls back to the
        // source name.
        if(string.IsNullOrWhiteSpace(container.Bez)) container.Bez = name;
        // The container events let colour, visibility and regression changes made by the user flow
        // back into the view model.
        container.CustomColorChanged += Container_CustomColorChanged;
        container.VisChanged += Container_VisChanged;
        container.HasLinearRegressionChanged += Container_HasLinearRegressionChanged;
        container.Ys = values;
        container.Xs = dates;

        return container;
    }

    protected StackedLinePlotContainer CreateStackedLineContainer(clsDataKonfig dk, double[] values, double[] dates)
    {
        return CreateStackedLineContainer(dk.sName, dk.bez, dk.Einheit, values, dates);
    }
    protected StackedLinePlotContainer CreateStackedLineContainer(FormulaInstance formula, FetchingResult fetchingResult)
    {
        return CreateStackedLineContainer(formula.Name, formula.Name, "", fetchingResult.Values, fetchingResult.Dates);
    }
    protected StackedLinePlotContainer CreateStackedLineContainer(CsvImportData data)
    {
        return CreateStackedLineContainer(data.Name, data.Description, data.Unit, data.Ys, data.Xs);
    }
    /// <summary>
    /// Builds a stacked line container. In high-performance mode it draws a plain SignalXY without
    /// fill; otherwise it draws a ScatterLine filled down to y in the series colour. Stacking of
    /// the values happens later, in StackUpPlottables.
    /// </summary>
    protected StackedLinePlotContainer CreateStackedLineContainer(string name, string description, string unit, double[] values, double[] dates)
    {
        if (!SignalVisuals.TryGetValue(name, out var visualTriple))
        {
            visualTriple.Color = IxvaNor.Library.Services.ColorProvider.ConvertScottPlotToDrawing(IxvaNor.Library.Services.ColorProvider.GetInstance().GetColor(this));
            visualTriple.Visibility = true;
            visualTriple.Linear = false;
            SignalVisuals.Add(name, visualTriple);
        }

        var color = IxvaNor.Library.Services.ColorProvider.ConvertDrawingToScottPlot(visualTriple.Color);
        IPlottable main;
        if (IsHighPerformanceStacked)
        {
            var signalOnly = PlotControl.Plot.Add.SignalXY(dates, values, color: color);
            signalOnly.LineWidth = 1;
            signalOnly.MarkerSize = 0;
            signalOnly.LegendText = name;
            signalOnly.ConnectStyle = ConnectStyle.StepHorizontal;
            main = signalOnly;
        }
        else
        {
            var scatter = PlotControl.Plot.Add.ScatterLine(dates, values, color: color);
            scatter.FillY = true;
            scatter.FillYColor = color;
            scatter.LineWidth = 1;
            scatter.MarkerSize = 0;
            scatter.LegendText = name;
            scatter.ConnectStyle = ConnectStyle.StepHorizontal;
            main = scatter;
        }

        // Visibility is set through IPlottable, so it applies to whichever plottable was created.
        main.IsVisible = visualTriple.Visibility;

        Marker marker = PlotControl.Plot.Add.Marker(0, 0, MarkerShape.FilledCircle, 10);
        marker.IsVisible = false;

        // As in the signal container, the hidden marker and the SignalVisuals colour, visibility
        // and linear flag go into the container.
        var container = new StackedLinePlotContainer(main, marker, ColorProvider.ConvertDrawingToScottPlot(visualTriple.Color), visualTriple.Visibility, visualTriple.Linear, unit, description);
        if(string.IsNullOrWhiteSpace(container.Bez)) container.Bez = name;
        container.CustomColorChanged += Container_CustomColorChanged;
        container.VisChanged += Container_VisChanged;
        container.HasLinearRegressionChanged += Container_HasLinearRegressionChanged;
        container.Ys = values;
        container.Xs = dates;

        return container;
    }

    /// <summary>
    /// Bar container creation follows the same naming as the signal overloads: the sName,
    /// description and unit from the configuration.
    /// </summary>
    protected BarPlotContainer CreateBarContainer(clsDataKonfig dk, double[] values, double[] dates)
    {
        return CreateBarContainer(dk.sName, dk.bez, dk.Einheit, values, dates);
    }
    /// <summary>
    /// As with signal containers, the formula name doubles as the description and the unit is
    /// empty.
    /// </summary>
    protected BarPlotContainer CreateBarContainer(FormulaInstance formula, FetchingResult fetchingResult)
    {
        return CreateBarContainer(formula.Name, formula.Name, "", fetchingResult.Values, fetchingResult.Dates);
    }
    /// <summary>
    /// CSV imports supply their own description, unit and value arrays.
    /// </summary>
    protected BarPlotContainer CreateBarContainer(CsvImportData data)
    {
        return CreateBarContainer(data.Name, data.Description, data.Unit, data.Ys, data.Xs);
    }
}
