/*
 * Part of the plot view model that holds the observable UI state of the chart and reacts to
 * changes in it. Generated change handlers for the title, the stacked mode, the custom X data, the
 * highlighted series and the free interaction flag update the ScottPlot plottables or regenerate
 * the plot. Relay commands open and close the statistics popup, cancel open popups and adjust
 * markers. Most visual changes end in RefreshPlot so the control redraws.
 */
using System.Collections.Concurrent;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ScottPlot;
using ScottPlot.Plottables;
using SiMon_Classes;
using IxvaNor.Library.Calculation;
using IxvaNor.Library.Helper;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Services;
using TimeAxis = ScottPlot.TickGenerators.TimeAxis;
using static IxvaNor.Library.Localization.LanguageManager;
using SKSurface = SkiaSharp.SKSurface;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    /// <summary>
    /// Per-key visual settings: a colour, a visibility flag and a flag for drawing on two axes.
    /// </summary>
    [ObservableProperty]
    public partial Dictionary<string, (System.Drawing.Color color, bool visible, bool plotInTwoAxes)> SignalVisuals { get; set; }
    [ObservableProperty] public partial DataStats DataStatistics { get; set; }
    [ObservableProperty] public partial DiagramDateWrapper DateFrom { get; set; }
    [ObservableProperty] public partial DiagramDateWrapper DateTo { get; set; }
    [ObservableProperty] public partial Crosshair HighlightedPoint { get; set; }
    /// <summary>
    /// Legend text of the highlighted series; changing it restyles lines and markers in
    /// OnHighlightedDKStringChanged.
    /// </summary>
    [ObservableProperty] public partial string HighlightedDKString { get; set; }
    [ObservableProperty] public partial string LineYValue { get; set; }
    [ObservableProperty] public partial int DataColumn { get; set; }
    [ObservableProperty] public partial double HighlightBorderOpacity { get; set; }
    [ObservableProperty] public partial double HighlightXBorderOpacity { get; set; }
    [ObservableProperty] public partial bool CtrlPressed { get; set; }

    /// <summary>
    /// Each change is passed to EvaluateInteraction by OnFreeInteractionActiveChanged.
    /// </summary>
    [ObservableProperty]
    public partial bool FreeInteractionActive { get; set; }
    [ObservableProperty] public partial bool TimeSpanPickerIsOpen { get; set; }
    [ObservableProperty] public partial FormulaTemplate? CurrentSelectionTemplate { get; set; }
    [ObservableProperty] public partial bool VariableSelectionVisibility { get; set; }
    [ObservableProperty] public partial string CurrentVariable { get; set; }
    [ObservableProperty] public partial bool ColorSelectionVisibility { get; set; }
    [ObservableProperty] public partial IPlotContainer CurrentColorSelectedContainer { get; set; }
    [ObservableProperty] public partial SignalPlotContainer CurrentColorSelectedSignal { get; set; }
    [ObservableProperty] public partial StackedLinePlotContainer CurrentColorSelectedStackedLine { get; set; }
    [ObservableProperty] public partial BarPlotContainer CurrentColorSelectedBar { get; set; }
    [ObservableProperty] public partial ScatterPlotContainer CurrentColorSelectedScatter { get; set; }

    [ObservableProperty]
    public partial bool LinePositionPopupIsOpen { get; set; }

    [ObservableProperty] public partial string LinePositionText { get; set; }

    [ObservableProperty]
    public partial HorizontalLine LineToChange { get; set; }
    [ObservableProperty] public partial bool LinearRegressionPopupIsOpen { get; set; }

    partial void OnTitleChanged(string value)
    {
        // An empty title is replaced by the current time. Assigning Title re-enters this handler
        // with the non-empty text, so the plot title is never left blank.
        if(value.IsNullOrWhiteSpace())
            Title = DateTime.Now.ToString();

        PlotControl.Plot.Title(Title);
        RefreshPlot();
    }
    async partial void OnIsHighPerformanceStackedChanged(bool value)
    {
        // Only stacked line charts are affected by this mode, so other chart types skip the
        // regeneration.
        if(!IsStackedLineChart)
            return;

        await RegeneratePlot(false, false);
    }
    partial void OnXAxisDataChanged(DataContainer? value)
    {
        HasCustomXData = value != null;
    }
    partial void OnHighlightedDKStringChanged(string? oldValue, string newValue)
    {
        var hasOldValue = false;


        if (oldValue != null)
            hasOldValue = true;

        // The old series goes back to width 1 and the new one gets width 2. Because of the
        // else-if, if old and new text are equal, the matching series only gets width 1.
        foreach (var plot in SignalPlots.Select(x => x.Plottable as SignalXY))
        {
            if (plot == null)
                continue;

            if (hasOldValue && plot.LegendText == oldValue)
            {
                plot.LineStyle.Width = 1;
            }
            else if(plot.LegendText == newValue)
            {
                // Marker visibility is cleared on every signal container when the new highlight is
                // found, so no marker from an earlier selection stays visible.
                foreach (var dk in SignalPlots)
                    dk.Marker.IsVisible = false;

                plot.LineStyle.Width = 2;
            }
        }

        SignalXY? signal = null;
        foreach (var plot in ScatterPlots)
        {
            if (plot == null)
                continue;

            signal = plot.Plottable as SignalXY;
            if (signal == null)
                continue;

            // Scatter series use the same old and new test. For example, with old "A" and new "B",
            // A's container marker goes to 10 and its signal markers to 3, while B's go to 13 and
            // 5.
            if (hasOldValue && signal.LegendText == oldValue)
            {
                plot.Marker.Size = 10;
                signal.MarkerSize = 3f;
            }
            else if (signal.LegendText == newValue)
            {
                plot.Marker.Size = 13;
                signal.MarkerSize = 5f;
            }
        }

        RefreshPlot();
    }
    partial void OnFreeInteractionActiveChanged(bool value)
    {
        EvaluateInteraction(value);
    }

    
    
    [RelayCommand]
    private async Task Regenerating(bool hardRefresh)
    {
        // A hard refresh sets SignalNeedsSetup before regenerating, so the signals are set up
        // again.
        if (hardRefresh)
            SignalNeedsSetup = true;

        await RegeneratePlot(false);
    }

    [RelayCommand]
    private void ShowDKStats(IPlotContainer container)
    {
        // The popup is hidden first and stays hidden when the container does not hold a SignalXY.
        ShowStats = false;
        var plottable = container.Plottable;

        if (plottable is not SignalXY dk)
            return;

        ShowStatisticsForPoints(dk.Xs, dk.Ys, dk.LegendText);
        ShowStats = true;
    }

    [RelayCommand]
    private void CloseStatsPupUp()
    {
        // The stats data is emptied before hiding, so an old table does not show when the popup
        // opens again.
        DataStatistics.AnalysedData.Clear();
        DataStatistics.Header.Clear();
        ShowStats = false;
    }

    [RelayCommand]
    private void GenericPopupCancelled()
    {
        CtrlPressed = false;
        // Resetting this flag runs EvaluateInteraction(false) through its change handler if it was
        // set.
        FreeInteractionActive = false;

        LinePositionPopupIsOpen = false;
        LinearRegressionPopupIsOpen = false;

        ShowDetailWindow(false);
    }

    [RelayCommand]
    private void SetMarkerHidden(IPlotContainer container)
    {
        container.Marker.IsVisible = false;
    }

    [RelayCommand]
    private void SetMarkerSmall(IPlotContainer container)
    {
        // Only the size changes; the marker's visibility stays as it was.
        container.Marker.Size = 5;
    }
}
