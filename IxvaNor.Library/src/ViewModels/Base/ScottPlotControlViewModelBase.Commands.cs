/*
 * Holds the user-facing commands of the plot view model. Each command works on the shared plot
 * (PlotControl.Plot), the four container lists (signal, bar, stacked line and scatter), the
 * highlight name and the regression-line dictionary. Removing a data source takes the container
 * out of its list, takes its plottables off the plot and detaches its three event handlers, in
 * that order. Formula variable selection is a pause-and-resume exchange: one command awaits a
 * TaskCompletionSource per variable, and the source-pressed or cancel commands complete it.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using Newtonsoft.Json;
using ScottPlot;
using ScottPlot.Plottables;
using SiMon_Classes;
using SiMon_Common.Extensions;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    /// <summary>
    /// Closes any other popup first, so only the statistics popup ends up open. It does nothing
    /// when the container has no statistics tuple, whose items are read by position as minimum,
    /// maximum, average and count.
    /// </summary>
    [RelayCommand]
    protected void ShowDKStats(IPlotContainer plotContainer)
    {
        CloseAllPopups();

        if (plotContainer.MinMaxAvarage == null)
            return;

        string name = GetLegendTextFromPlottable(plotContainer.Plottable);

        double min = plotContainer.MinMaxAvarage.Item1;
        double max = plotContainer.MinMaxAvarage.Item2;
        double avg = plotContainer.MinMaxAvarage.Item3;
        int count = plotContainer.MinMaxAvarage.Item4;
        string unit = plotContainer.Unit;

        DataStatistics = new DataStats(name, min, max, avg, count, unit);
        PopUpIsOpen = true;
    }

    /// <summary>
    /// Clears only the statistics popup flag and leaves every other popup state as it is.
    /// </summary>
    [RelayCommand]
    protected void CloseStatsPupUp()
    {
        PopUpIsOpen = false;
    }

    [RelayCommand]
    protected void GenericPopupCancelled()
    {
        CloseAllPopups();
    }

    /// <summary>
    /// A marker size of 0 hides the markers. Scatter containers and plottables without markers are
    /// skipped, so their markers keep their size.
    /// </summary>
    [RelayCommand]
    protected void SetMarkerHidden(IPlotContainer plottable)
    {
        if (plottable.Plottable is IHasMarker marker
            && plottable is not ScatterPlotContainer)
            SetMarkerSize(marker, 0);
    }

    /// <summary>
    /// The same rule as the hidden setting, with a marker size of 3.
    /// </summary>
    [RelayCommand]
    protected void SetMarkerSmall(IPlotContainer plottable)
    {
        if (plottable.Plottable is IHasMarker marker
            && plottable is not ScatterPlotContainer)
            SetMarkerSize(marker, 3);
    }

    /// <summary>
    /// The same rule as the hidden setting, with a marker size of 5.
    /// </summary>
    [RelayCommand]
    protected void SetMarkerLarge(IPlotContainer plottable)
    {
        if (plottable.Plottable is IHasMarker marker
            && plottable is not ScatterPlotContainer)
            SetMarkerSize(marker, 5);
    }

    /// <summary>
    /// Flips the container's own flag and then redraws. The container decides how the flag affects
    /// the plottable.
    /// </summary>
    [RelayCommand]
    protected void ToggleVisibility(IPlotContainer plottable)
    {
        plottable.IsVisible = !plottable.IsVisible;
        RefreshPlot();
    }

    /// <summary>
    /// Finds the legend text, then looks for a matching data configuration, formula and CSV import.
    /// A name that matches in several lists is deleted from each of them. When no data
    /// configuration matches, DeleteDataKonfig receives null and takes its example-data path.
    /// </summary>
    [RelayCommand]
    protected async Task DeletePlottable(IPlotContainer plotContainer)
    {
        string name = GetLegendTextFromPlottable(plotContainer.Plottable);
        await DeleteDataKonfig(DataKonfigs.FirstOrDefault(x => x.sName == name));
        await DeleteFormula(FormulaInstances.FirstOrDefault(x => x.Name == name));
        await DeleteCsvData(CsvData.FirstOrDefault(x => x.Name == name));
    }

    /// <summary>
    /// A null argument removes the example data series instead. Otherwise the configuration leaves
    /// both lists, and every kind of plottable with its name is removed. The stacked-line step
    /// awaits a full plot regeneration.
    /// </summary>
    [RelayCommand]
    protected async Task DeleteDataKonfig(clsDataKonfig dk)
    {
        if (dk == null)
        {
            RemoveExampleData();
            return;
        }

        DataKonfigs.Remove(dk);
        NoValuesDKs.Remove(dk);
        RemoveSignal(dk.sName);
        RemoveBar(dk.sName);
        await RemoveStackedLine(dk.sName);
        RemoveScatter(dk.sName);
    }

    /// <summary>
    /// Returns on null. Otherwise it removes the formula and every plottable kind labelled with the
    /// formula's name.
    /// </summary>
    [RelayCommand]
    protected async Task DeleteFormula(FormulaInstance formula)
    {
        if (formula == null)
            return;

        FormulaInstances.Remove(formula);
        RemoveSignal(formula.Name);
        RemoveBar(formula.Name);
        await RemoveStackedLine(formula.Name);
        RemoveScatter(formula.Name);
    }

    /// <summary>
    /// Returns on null. Otherwise it removes the import and every plottable kind labelled with its
    /// name.
    /// </summary>
    [RelayCommand]
    protected async Task DeleteCsvData(CsvImportData csvData)
    {
        if (csvData == null)
            return;

        CsvData.Remove(csvData);
        RemoveSignal(csvData.Name);
        RemoveBar(csvData.Name);
        await RemoveStackedLine(csvData.Name);
        RemoveScatter(csvData.Name);
    }

    /// <summary>
    /// Only the first signal container whose legend text matches is removed. If the removed series
    /// was highlighted, the highlight is cleared first so that no name points at a missing
    /// plottable.
    /// </summary>
    protected void RemoveSignal(string legendText)
    {
        var plot = SignalPlots.FirstOrDefault(x =>
            x.Plottable is SignalXY sig && sig.LegendText == legendText);

        if (plot?.Plottable is not SignalXY signalXY)
            return;

        if (HighlightedDKString == signalXY.LegendText)
            HighlightedDKString = "";

        SignalPlots.Remove(plot);
        // Both the marker and the signal itself are taken off the plot, because the container owns
        // two plot items.
        PlotControl.Plot.Remove(plot.Marker);
        PlotControl.Plot.Remove(signalXY);

        // Detaching the handlers stops the removed container from calling back into this view
        // model.
        plot.CustomColorChanged -= Container_CustomColorChanged;
        plot.VisChanged -= Container_VisChanged;
        plot.HasLinearRegressionChanged -= Container_HasLinearRegressionChanged;

        RefreshPlot();
    }


    /// <summary>
    /// Works like RemoveSignal, but the second plot item it removes is the container's highlighted
    /// bar rather than a marker.
    /// </summary>
    protected void RemoveBar(string legendText)
    {
        var plot = BarPlots.FirstOrDefault(x =>
            x.Plottable is BarPlot bar && bar.LegendText == legendText);

        if (plot?.Plottable is not BarPlot barPlot)
            return;

        if (HighlightedDKString == barPlot.LegendText)
            HighlightedDKString = "";

        BarPlots.Remove(plot);
        PlotControl.Plot.Remove(plot.HighlightedBar);
        PlotControl.Plot.Remove(barPlot);

        plot.CustomColorChanged -= Container_CustomColorChanged;
        plot.VisChanged -= Container_VisChanged;
        plot.HasLinearRegressionChanged -= Container_HasLinearRegressionChanged;

        RefreshPlot();
    }


    /// <summary>
    /// By default it regenerates the plot without a notification and without re-evaluating the
    /// from/to values. Passing false only redraws.
    /// </summary>
    protected async Task RemoveStackedLine(string legendText, bool regenerateAfter = true)
    {
        var plot = StackedLinePlots.FirstOrDefault(x =>
            x.Plottable is IHasLegendText legend && legend.LegendText == legendText);

        if (plot?.Plottable is not IHasLegendText hasLegend)
            return;

        if (HighlightedDKString == hasLegend.LegendText)
            HighlightedDKString = "";

        StackedLinePlots.Remove(plot);
        PlotControl.Plot.Remove(plot.Marker);
        PlotControl.Plot.Remove(plot.Plottable);

        plot.CustomColorChanged -= Container_CustomColorChanged;
        plot.VisChanged -= Container_VisChanged;
        plot.HasLinearRegressionChanged -= Container_HasLinearRegressionChanged;

        if (regenerateAfter)
        {
            await RegeneratePlot(showNotification: false, reevaluateFromToValues: false);
        }
        else
        {
            RefreshPlot();
        }
    }


    /// <summary>
    /// Matches any plottable with legend text in the scatter list, then removes its marker and
    /// plottable and detaches the handlers, as the other removal methods do.
    /// </summary>
    protected void RemoveScatter(string legendText)
    {
        var plot = ScatterPlots.FirstOrDefault(x =>
            x.Plottable is IHasLegendText sc && sc.LegendText == legendText);

        if (plot?.Plottable is not IHasLegendText scatterPlot)
            return;

        if (HighlightedDKString == scatterPlot.LegendText)
            HighlightedDKString = "";

        ScatterPlots.Remove(plot);
        PlotControl.Plot.Remove(plot.Marker);
        PlotControl.Plot.Remove(plot.Plottable);

        plot.CustomColorChanged -= Container_CustomColorChanged;
        plot.VisChanged -= Container_VisChanged;
        plot.HasLinearRegressionChanged -= Container_HasLinearRegressionChanged;

        RefreshPlot();
    }


    /// <summary>
    /// Matches the first signal container labelled with either the English or the German example
    /// label. Unlike the other removal methods, it also drops the SignalVisuals entry keyed by that
    /// label and does not redraw.
    /// </summary>
    protected void RemoveExampleData()
    {
        var plot = SignalPlots.FirstOrDefault(x =>
                x.Plottable is IHasLegendText legend
                && (legend.LegendText == "Example data" || legend.LegendText == "Beispiel Daten"));

        if (plot is not { Plottable: IHasLegendText hasLegend })
            return;

        SignalPlots.Remove(plot);
        PlotControl.Plot.Remove(plot.Plottable);
        PlotControl.Plot.Remove(plot.Marker);

        plot.CustomColorChanged -= Container_CustomColorChanged;
        plot.VisChanged -= Container_VisChanged;
        plot.HasLinearRegressionChanged -= Container_HasLinearRegressionChanged;

        if (HighlightedDKString == hasLegend.LegendText)
            HighlightedDKString = "";

        SignalVisuals.Remove(hasLegend.LegendText);
    }

    /// <summary>
    /// Removes the custom X data, then regenerates without a notification and without re-evaluating
    /// the date range.
    /// </summary>
    [RelayCommand]
    public async Task RemoveCustomXAxis()
    {
        RemoveXData();

        await RegeneratePlot(false, false);
    }

    [RelayCommand]
    public void AddFormula(FormulaInstance instance)
    {
        AddData(instance, false);
    }

    /// <summary>
    /// Takes its text either from the locked value or from the input field. Commas become dots, so
    /// "12,5" parses as 12.5 under the invariant culture.
    /// </summary>
    [RelayCommand]
    private void AddLine(bool useLockedValue = false)
    {
        string inputValue;
        if (useLockedValue)
            inputValue = _UsableYValueString!;
        else
            inputValue = LineYValue!;

        inputValue = inputValue?.Replace(',', '.') ?? "";

        // Empty or non-numeric input adds nothing.
        if (inputValue.IsNullOrWhiteSpace())
            return;

        if (!DataHandler.IsNumericOnlyInput(inputValue))
            return;

        double y = Convert.ToDouble(inputValue, CultureInfo.InvariantCulture);
        var line = PlotControl.Plot.Add.HorizontalLine(y);
        // The label shows two decimals, so 12.5 is shown as "12.50". Keeping the line in Lines
        // lets RemoveLine find it later.
        line.Text = $"{line.Y:0.00}";
        Lines.Add(line);

        RefreshPlot();
    }

    /// <summary>
    /// Gathers the containers from all four lists. The regression dictionary is keyed by legend
    /// text.
    /// </summary>
    [RelayCommand]
    private void RegenerateLinearRegressionLines(bool isInitial = false)
    {
        List<IPlotContainer> containers = [];
        containers.AddRange(SignalPlots);
        containers.AddRange(BarPlots);
        containers.AddRange(StackedLinePlots);
        containers.AddRange(ScatterPlots);

        // On the initial pass, every LinePlot on the plot is removed, not only the regression
        // lines. Lines are then rebuilt for each container that has the flag set.
        if (isInitial) //Initial
        {
            _LinearRegressions.Clear();
            PlotControl.Plot.PlottableList.RemoveAll(x => x is LinePlot);

            foreach (var container in containers
                .Where(x => x.ShowLinearRegressionLine))
                AddLinearRegression(container);

            RefreshPlot();
        }
        else //onCheckboxChange
        {
            foreach (IPlotContainer container in containers)
            {
                // Containers whose plottable has no legend text cannot be keyed, so they are
                // skipped.
                if (container.Plottable is not IHasLegendText plottable)
                    continue;

                bool containesItem = _LinearRegressions.ContainsKey(plottable.LegendText);
                bool wantItem = container.ShowLinearRegressionLine;

                if (containesItem && !wantItem)
                {
                    PlotControl.Plot.Remove(_LinearRegressions[plottable.LegendText]);
                    _LinearRegressions.Remove(plottable.LegendText);
                }
                else if (!containesItem && wantItem)
                    AddLinearRegression(container);
            }

            RefreshPlot();
            CloseAllPopups();
        }
    }

    /// <summary>
    /// Closes the other popups before opening the regression manager, so only one popup is open at
    /// a time.
    /// </summary>
    [RelayCommand]
    private void ManageLinearRegressions()
    {
        CloseAllPopups();
        LinearRegressionPopupIsOpen = true;
    }

    [RelayCommand]
    private void CheckBoxPressed()
    {
        RefreshPlot();
    }

    /// <summary>
    /// Sets the control height back to 400.
    /// </summary>
    [RelayCommand]
    private void ResetHeight()
    {
        Height = 400;
    }

    /// <summary>
    /// Hides the benchmark overlay before auto-scaling, then redraws.
    /// </summary>
    [RelayCommand]
    private void ZoomToFitAll()
    {
        PlotControl.Plot.Benchmark.IsVisible = false;

        AutoScalePlot();
        RefreshPlot();
    }

    /// <summary>
    /// Sets both axes to the limits reported by that container's plottable.
    /// </summary>
    [RelayCommand]
    private void ZoomToFitPlottable(IPlotContainer plotContainer)
    {
        PlotControl.Plot.Axes.SetLimits(plotContainer.Plottable.GetAxisLimits());

        RefreshPlot();
    }

    /// <summary>
    /// Compares the chosen text with the localized labels. Each match sets DateFrom and DateTo from
    /// the handler's pair, with Item1 as the start and Item2 as the end.
    /// </summary>
    [RelayCommand]
    protected async Task DateQuickSelection(string languageString)
    {
        if (languageString == LanguageProvider.VVdate03) // Today
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.TodayDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.TodayDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate13) // Yesterday
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.YesterdayDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.YesterdayDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate09) // 7 Days
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.SevenDaysDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.SevenDaysDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate14) // Last Week
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.LastWeekDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.LastWeekDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate05) // This Month
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.ThisMonthDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.ThisMonthDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate15) // Last Month
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.LastMonthDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.LastMonthDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate16) // Last Year
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.LastYearDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.LastYearDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate06) // Year
        {
            DateFrom = DateHandler.GetFromDateFromString(DateHandler.ThisYearDateString.Item1);
            DateTo = DateHandler.GetToDateFromString(DateHandler.ThisYearDateString.Item2);
        }
        else if (languageString == LanguageProvider.VVdate17) // Custom
        {
            OpenTimeSpanPicker();
            return;
        }

        // Text that matches no label leaves the dates unchanged but still regenerates, with a
        // notification and with the from/to values re-evaluated.
        await RegeneratePlot(true, true);
    }

    /// <summary>
    /// Adds a draggable span centred on the visible bottom-axis range and one fifth as wide. For a
    /// range of 0 to 100, the midpoint is 50 and the span covers 40 to 60.
    /// </summary>
    [RelayCommand]
    private void AddFocus()
    {
        double min = PlotControl.Plot.Axes.Bottom.Min;
        double max = PlotControl.Plot.Axes.Bottom.Max;
        double median = (min + max) / 2;

        var span = PlotControl.Plot.Add.HorizontalSpan(
            median - (max - min) / 10,
            median + (max - min) / 10);

        (span as AxisSpan)!.IsDraggable = true;
        RefreshPlot();
    }

    /// <summary>
    /// Does nothing when no lines exist. With no argument, the first line in Lines is removed. The
    /// line leaves both the list and the plot.
    /// </summary>
    [RelayCommand]
    private void RemoveLine(HorizontalLine? line = null)
    {
        if (Lines.IsNullOrEmpty())
            return;

        line ??= Lines[0];
        Lines.Remove(line);
        PlotControl.Plot.Remove(line);

        RefreshPlot();
    }

    /// <summary>
    /// From None, the layout becomes frameless and the mode changes to XAndY. XAndY passes true to
    /// the helper. All and any other value call the helper without an argument.
    /// </summary>
    [RelayCommand]
    private void ToggleAxisVisibility()
    {
        switch (_AxisVisible)
        {
            case ShowAxisMode.None:
                PlotControl!.Plot.Layout.Frameless(true);
                _AxisVisible = ShowAxisMode.XAndY;
                break;
            case ShowAxisMode.XAndY:
                RevertFramelessHelper(true);
                break;
            case ShowAxisMode.All:
                RevertFramelessHelper();
                break;
            default:
                RevertFramelessHelper();
                break;
        }
        RefreshPlot();
    }

    /// <summary>
    /// While formula variables are being chosen, a click supplies the current variable's source
    /// instead of changing the highlight.
    /// </summary>
    [RelayCommand]
    protected void SelectedDataKonfig(string name)
    {
        if (VariableSelectionVisibility)
        {
            FormulaVariableSourcePressed(name);
            return;
        }

        // The crosshair is created once, on first use, and starts hidden with its vertical line
        // off.
        if (HighlightedPoint == null)
        {
            Crosshair crosshair = AddHighlightingLine();
            crosshair.VerticalLine.IsVisible = false;
            crosshair.IsVisible = false;
            HighlightedPoint = crosshair;
        }

        // Clicking the name that is already highlighted clears the highlight on every container in
        // all four lists.
        if (HighlightedDKString == name)
        {
            HighlightedDKString = "";
            foreach (var plotContainer in SignalPlots)
                plotContainer.IsHighlighted = false;
            foreach (var plotContainer in BarPlots)
                plotContainer.IsHighlighted = false;
            foreach (var plotContainer in StackedLinePlots)
                plotContainer.IsHighlighted = false;
            foreach (var plotContainer in ScatterPlots)
                plotContainer.IsHighlighted = false;

            return;
        }

        HighlightedDKString = name;

        // The matching signal, bar and scatter containers are moved to the front when highlighted.
        // Stacked-line containers only change their flag and keep their drawing order.
        foreach (var plotContainer in SignalPlots)
        {
            if (plotContainer.Plottable is IHasLegendText legend && legend.LegendText == name)
            {
                PlotControl.Plot.MoveToFront(plotContainer.Plottable);
                plotContainer.IsHighlighted = true;
            }
            else
                plotContainer.IsHighlighted = false;
        }

        foreach (var plotContainer in BarPlots)
        {
            if (plotContainer.Plottable is IHasLegendText legend && legend.LegendText == name)
            {
                PlotControl.Plot.MoveToFront(plotContainer.Plottable);
                plotContainer.IsHighlighted = true;
            }
            else
                plotContainer.IsHighlighted = false;
        }

        foreach (var plotContainer in StackedLinePlots)
        {
            if (plotContainer.Plottable is IHasLegendText legend && legend.LegendText == name)
                plotContainer.IsHighlighted = true;
            else
                plotContainer.IsHighlighted = false;
        }

        foreach (var plotContainer in ScatterPlots)
        {
            if (plotContainer.Plottable is IHasLegendText legend && legend.LegendText == name)
            {
                PlotControl.Plot.MoveToFront(plotContainer.Plottable);
                plotContainer.IsHighlighted = true;
            }
            else
                plotContainer.IsHighlighted = false;
        }
    }

    /// <summary>
    /// For each variable, a new completion source is created and awaited until a source is pressed
    /// or the selection is cancelled. A null result stops the loop as a cancellation.
    /// </summary>
    [RelayCommand]
    protected async Task StartFormulaVariableSelection(FormulaTemplate template)
    {
        if (template.Variables.IsNullOrEmpty())
        {
            ShowGenericError("Formula contains no variables", "Formel enthält keine Variablen");
            return;
        }

        bool cancelled = false;

        CloseAllPopups();

        VariableSelectionVisibility = true;
        CurrentSelectionTemplate = template;
        List<string> variableValues = [];

        foreach (var variable in template.Variables)
        {
            // A completed TaskCompletionSource cannot be reset, so each variable gets a new one.
            _VariableSelectionContinued = new TaskCompletionSource<string?>();

            CurrentVariable = variable;
            string? result = await _VariableSelectionContinued.Task;

            if (result == null)
            {
                cancelled = true;
                break;
            }

            variableValues.Add(result);
        }

        VariableSelectionVisibility = false;

        if (cancelled)
        {
            ShowGenericInformation("Formula initialization cancelled", "Formel Initialisierung abgebrochen");
            return;
        }
        // Every variable must have received a non-empty source name, or nothing is added.
        if (variableValues.Count != template.Variables.Count
            || variableValues.Any(x => x.IsNullOrEmpty()))
        {
            ShowGenericError("Not all variables were set correctly", "Nicht alle Variablen wurden korrekt gesetzt");
            return;
        }

        // Each "[variable]" is replaced by its chosen source, matched by position. With the
        // formula "[a]+[b]" and the sources X and Y, the result is "[X]+[Y]", which becomes the
        // instance name.
        string resultingString = template.Formula;

        int id = 0;
        foreach (string variable in template.Variables)
        {
            if (id >= variableValues.Count)
                break;

            resultingString = resultingString.Replace("["+variable+"]", "[" + variableValues[id] + "]");
            id++;
        }

        var instance = new FormulaInstance(
            Name: resultingString,
            Template: template,
            MatchOnlyOnExistingValues: false,
            ValueMatchingType: ValueMatchingType.Minute,
            SourceNames: variableValues);

        // The formula is added before the plot is regenerated, so the regeneration includes the
        // new instance.
        AddFormula(instance);

        await RegeneratePlot(false, false);
    }

    /// <summary>
    /// Completing with null makes the waiting selection loop end as cancelled. TrySetResult does
    /// nothing if that step was already completed.
    /// </summary>
    [RelayCommand]
    protected void CancelFormulaVariableSelection()
    {
        _VariableSelectionContinued.TrySetResult(null);
    }

    /// <summary>
    /// Completes the awaited variable step with the pressed name. A null name completes it with
    /// null, which the loop treats as a cancellation.
    /// </summary>
    [RelayCommand]
    protected void FormulaVariableSourcePressed(string name)
    {
        if (name == null)
            _VariableSelectionContinued.TrySetResult(null);
        else
            _VariableSelectionContinued.TrySetResult(name);
    }

    /// <summary>
    /// The base version only closes the open popups. Derived view models can override it.
    /// </summary>
    [RelayCommand]
    protected virtual void OpenTimeSpanPicker()
    {
        CloseAllPopups();
    }

    /// <summary>
    /// Passes the container straight on to OpenDkContextMenuEvent.
    /// </summary>
    [RelayCommand]
    protected void OpenContextMenu(IPlotContainer plotContainer)
    {
        OpenDkContextMenuEvent(plotContainer);
    }
}
