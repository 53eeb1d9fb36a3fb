/*
 * Builds the plotted series of a ScottPlot-based view model and handles mouse interaction with
 * them. Bar and scatter containers reuse colour, visibility and regression settings stored by name
 * in SignalVisuals, or register new ones there. Each container gets handlers for later changes and
 * keeps its raw Xs and Ys. A scatter series can be re-keyed against the signal named by XAxisData
 * through BuildXY and FindValue. Interaction helpers switch between free and horizontal-only
 * panning, fill the context menu, find nearest points or bars, and drag lines or a right-click
 * span. StackUpPlottables rebuilds the stacked line series on one shared X grid and adds each
 * visible series onto one already rebuilt.
 */
using System;
using System.Drawing;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.AxisRules;
using ScottPlot.Plottables;
using SiMon_Classes;
using SiMon_Common;
using SiMon_Common.Extensions;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels;
using System.Linq;
using System.Collections.Generic;
using System.Threading.Tasks;
using GalreRio;
using IxvaNor.Library.Events.Handler;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    /// <summary>
    /// Adds a vertical bar series and a hidden hatched highlight bar, sizes every bar to the
    /// smallest date gap, then wraps both in a BarPlotContainer with change handlers attached.
    /// </summary>
    protected BarPlotContainer CreateBarContainer(string name, string description, string unit, double[] values, double[] dates)
    {
        // On a miss, the settings get the next colour from ColorProvider, are made visible and
        // have no regression. They are then stored under the name, so later calls with the same
        // name reuse that look.
        if (!SignalVisuals.TryGetValue(name, out var param))
        {
            param.Color = ColorProvider.ConvertScottPlotToDrawing(ColorProvider.GetInstance().GetColor(this));
            param.Visibility = true;
            param.Linear = false;

            SignalVisuals.Add(name, param);
        }

        var bar = PlotControl.Plot.Add.Bars(dates, values);
        bar.Horizontal = false;

        var color = ColorProvider.ConvertDrawingToScottPlot(param.Color);
        bar.Color = color;
        bar.IsVisible = param.Visibility;
        bar.LegendText = name;

        // Add dummy bar for legend
        var firstDate = dates.Length > 0 ? dates[0] : 0;
        var firstValue = dates.Length > 0 ? values[0] : 0;

        // A single bar of size 0 at the first point, with the series colour and hidden, is handed
        // to the container as its second plottable. With no dates it sits at 0,0.
        var highlightBarPlot = PlotControl.Plot.Add.Bar(firstDate, firstValue, 0);
        highlightBarPlot.Color = color;
        highlightBarPlot.IsVisible = false;

        var firstBar = highlightBarPlot.Bars.FirstOrDefault();
        if (firstBar != null)
        {
            // The diagonal hatch and thin outline set this bar apart from the plain series bars,
            // which get no outline below.
            firstBar.FillHatch = new ScottPlot.Hatches.Striped(ScottPlot.Hatches.StripeDirection.DiagonalDown);
            firstBar.LineWidth = 1;
        }

        // The smallest gap between consecutive dates becomes the width of every bar, so
        // neighbouring bars do not overlap. For example, dates 0, 0.5 and 2 give gaps of 0.5 and
        // 1.5, so the width is 0.5.
        double minDiff = double.MaxValue;

        foreach (var date in dates)
        {
            // IndexOf returns the first occurrence of the date. The last index is skipped because
            // it has no following date to subtract from.
            int index = Array.IndexOf(dates, date);

            if (index < 0 || index >= (dates.Length - 1))
            {
                continue;
            }

            double diff = dates[index + 1] - date;

            if (diff < minDiff) minDiff = diff;
        }

        // With fewer than two dates no gap is found, and the width falls back to 1/24.
        if (minDiff >= double.MaxValue) minDiff = 1 / 24d;

        foreach (var singleBar in bar.Bars)
        {
            singleBar.Size = minDiff;
            singleBar.LineWidth = 0;
        }

        var barContainer = new BarPlotContainer(bar, highlightBarPlot, ColorProvider.ConvertDrawingToScottPlot(param.Color), param.Visibility, param.Linear, unit, description);
        // Bez falls back to the signal name when the description is blank, so the container always
        // has a display label.
        if (string.IsNullOrWhiteSpace(barContainer.Bez)) barContainer.Bez = name;

        // Add event handlers
        barContainer.CustomColorChanged += Container_CustomColorChanged;
        barContainer.VisChanged += Container_VisChanged;
        barContainer.HasLinearRegressionChanged += Container_HasLinearRegressionChanged;

        // The container keeps the input arrays as given, not the plot's copy, for code that later
        // reads Xs and Ys.
        barContainer.Ys = values;
        barContainer.Xs = dates;

        return barContainer;
    }

    protected async Task<ScatterPlotContainer> CreateScatterPlotContainer(clsDataKonfig dk, double[] values, double[] dates)
    {
        // The overloads only unpack their source object into name, description, unit, values and
        // dates.
        return await CreateScatterPlotContainer(dk.sName, dk.bez, dk.Einheit, values, dates);
    }

    protected async Task<ScatterPlotContainer> CreateScatterPlotContainer(FormulaInstance formula, FetchingResult fetchingResult)
    {
        return await CreateScatterPlotContainer(formula.Name, formula.Name, "", fetchingResult.Values, fetchingResult.Dates);
    }

    protected async Task<ScatterPlotContainer> CreateScatterPlotContainer(CsvImportData data)
    {
        return await CreateScatterPlotContainer(data.Name, data.Description, data.Unit, data.Ys, data.Xs);
    }

    /// <summary>
    /// Creates a marker-only SignalXY series. It is optionally remapped so another signal supplies
    /// the X values, and it is wrapped in a ScatterPlotContainer with handlers and a hidden marker.
    /// </summary>
    protected async Task<ScatterPlotContainer> CreateScatterPlotContainer(string name, string description, string unit, double[] values, double[] dates)
    {
        // Just search once - if not found, create a new entry
        if (!SignalVisuals.TryGetValue(name, out var param))
        {
            param.Color = ColorProvider.ConvertScottPlotToDrawing(ColorProvider.GetInstance().GetColor(this));
            param.Visibility = true;
            param.Linear = false;

            SignalVisuals.Add(name, param);
        }

        var color = ColorProvider.ConvertDrawingToScottPlot(param.Color);

        // When an X-axis signal is chosen, it is fetched for the same time window. Each date is
        // then replaced by that signal's value, so the series plots value against value rather
        // than against time.
        var xDataName = XAxisData?.GetName();
        if (xDataName is not null)
        {
            var dataHandler = DataHandler.GetInstance(NotificationService);
            var result = await dataHandler.TryGetTimeSpan(xDataName, CalculateFromDate(), CalculateToDate(), _WebsocketSender, _Messenger, _TokenSource.Token, true);
            if (result.HasData)
            {
                // If the fetch returns no data, the original time axis is kept unchanged.
                var (xs, ys) = BuildXY(values, dates, result.Values, result.Dates);
                values = ys;
                dates = xs;
            }
        }

        // SignalXY expects ascending Xs, which BuildXY provides by sorting. A line width of 0
        // draws markers only, giving a scatter look.
        var signal = PlotControl.Plot.Add.SignalXY(dates, values, color);
        signal.LineWidth = 0;
        signal.MarkerSize = 3;
        signal.LegendText = name;
        signal.IsVisible = param.Visibility;

        // The marker is created hidden at the origin and handed to the container.
        var marker = PlotControl.Plot.Add.Marker(0, 0, MarkerShape.FilledCircle, 10);
        marker.IsVisible = false;

        var scatterContainer = new ScatterPlotContainer(signal, marker, ColorProvider.ConvertDrawingToScottPlot(param.Color), param.Visibility, param.Linear, unit, description);
        if (string.IsNullOrWhiteSpace(scatterContainer.Bez)) scatterContainer.Bez = name;

        // Add event handlers
        scatterContainer.CustomColorChanged += Container_CustomColorChanged;
        scatterContainer.VisChanged += Container_VisChanged;
        scatterContainer.HasLinearRegressionChanged += Container_HasLinearRegressionChanged;

        scatterContainer.Ys = values;
        scatterContainer.Xs = dates;

        return scatterContainer;
    }

    /// <summary>
    /// Adjusts the plot to a previously set frameless style
    /// </summary>
    /// <param name="onlyXY"><b>True</b> if only the XY axes are set; <b>False</b> if all are set</param>
    protected void RevertFramelessHelper(bool onlyXY = false)
    {
        // The title and the left and bottom axes with their labels are restored in both modes. The
        // right and top axes are restored only when onlyXY is false.
        PlotControl.Plot.Title(Title);

        var axes = PlotControl.Plot.Axes;
        axes.Left.IsVisible = true;
        axes.Bottom.IsVisible = true;
        axes.Top.Label.IsVisible = true;
        axes.Left.Label.IsVisible = true;
        axes.Bottom.Label.IsVisible = true;

        if (onlyXY)
        {
            _AxisVisible = ShowAxisMode.All;
        }
        else
        {
            axes.Right.IsVisible = true;
            axes.Top.IsVisible = true;
            _AxisVisible = ShowAxisMode.None;
        }
    }

    /// <summary>
    /// Adds elements to the standard context menu
    /// </summary>
    protected void SetMenuDefault()
    {
        // Without a menu nothing is built.
        if (PlotControl.Menu == null) return;

        // Clearing first keeps repeated calls from stacking duplicate entries.
        PlotControl.Menu.Clear();

        // Viewer controls get no clear entry. Otherwise the entry empties every source and
        // plottable collection, then the plot itself, and refreshes.
        if (!IsViewerControl)
            PlotControl.Menu.Add(LanguageProvider.VVmenuClear, plot =>
            {
                DataKonfigs.Clear();
                FormulaInstances.Clear();
                CsvData.Clear();
                StackedLinePlots.Clear();
                SignalPlots.Clear();
                BarPlots.Clear();
                ScatterPlots.Clear();
                Lines.Clear();

                plot.Clear();

                RefreshPlot(true);
            });

        // The label is chosen from the legend state when the menu is built, so the menu has to be
        // rebuilt after a toggle for the wording to match.
        PlotControl.Menu.Add(PlotControl.Plot.Legend.IsVisible ? LanguageProvider.VVhideLegend : LanguageProvider.VVshowLegend, ToggleLegendVisCommand.Execute);
        PlotControl.Menu.Add(LanguageProvider.VVregen03, plotControl =>
        {
            // The benchmark overlay is hidden before autoscaling.
            PlotControl.Plot.Benchmark.IsVisible = false;
            AutoScalePlot();
        });
        PlotControl.Menu.Add(LanguageProvider.VVregen02, async plotControl => await RegeneratingCommand.ExecuteAsync(true));
        PlotControl.Menu.AddSeparator();
        PlotControl.Menu.Add(LanguageProvider.VVadd06, plotControl => AddLineCommand.Execute(true));
        PlotControl.Menu.Add(LanguageProvider.VVadd09, plotControl => ManageLinearRegressionsCommand.Execute(null));
        PlotControl.Menu.AddSeparator();
        PlotControl.Menu.Add(LanguageProvider.VVtimespan03, plotControl => OpenTimeSpanPickerCommand.Execute(null));
        PlotControl.Menu.AddSeparator();
        PlotControl.Menu.Add(LanguageProvider.VVpopout, plotControl => OpenInNewWindow());
        PlotControl.Menu.Add(LanguageProvider.VVlayout06, plotControl => CopyToClipboard());
    }

    /// <summary>
    /// Evaluates the current settings and applies the right interaction style
    /// </summary>
    /// <param name="freeInteractionActive"><b>True</b> for free panning, <b>False</b> for limited panning</param>
    protected void EvaluateInteraction(bool freeInteractionActive)
    {
        // Free mode allows panning and zooming on both axes. Limited mode pans only horizontally
        // and leaves axis limits to EvaluteAxisSettings.
        if (freeInteractionActive)
        {
            SetFreeInteraction();
        }
        else
        {
            SetLimitedHorizontalInteraction();
        }
    }

    /// <summary>
    /// Apply horizontal interaction to the plot:
    ///     Pan: Left mouse button
    ///     Zoom: Mousez wheel
    /// </summary>
    protected void SetLimitedHorizontalInteraction()
    {
        // Enable advanced x-axis autoscaling for the Y-Axes with minimal zoom
        EvaluteAxisSettings();

        // Disable left click benchmark (interferes with dropping lines into the plot)
        PlotControl.UserInputProcessor.DoubleLeftClickBenchmark(false);

        // Enable panning with left mouse
        PlotControl.UserInputProcessor.LeftClickDragPan(enable: true, horizontal: true, vertical: false);

        // Disable right mouse zooming
        PlotControl.UserInputProcessor.RightClickDragZoom(enable: false, horizontal: false, vertical: false);
    }

    /// <summary>
    /// The predicate matches every non-null rule, so all axis rules are dropped before both-axis
    /// left-drag pan and right-drag zoom are enabled.
    /// </summary>
    protected void SetFreeInteraction()
    {
        PlotControl.Plot.Axes.Rules.RemoveAll(x => x != null);
        PlotControl.UserInputProcessor.DoubleLeftClickBenchmark(false);
        PlotControl.UserInputProcessor.LeftClickDragPan(true, true, true);
        PlotControl.UserInputProcessor.RightClickDragZoom(true, true, true);
    }

    protected static DataPoint GetNearestPointX(IPlottable plottable, Coordinates mouseLocation, RenderDetails renderDetails)
    {
        // Plottables without IGetNearest yield DataPoint.None. float.MaxValue as the maximum
        // distance lets any point count as nearest, however far away it is.
        return plottable is not IGetNearest getNearest ? DataPoint.None : getNearest.GetNearestX(mouseLocation, renderDetails, float.MaxValue);
    }

    protected static DataPoint GetNearestPoint(IPlottable plottable, Coordinates mouseLocation, RenderDetails renderDetails)
    {
        return plottable is not IGetNearest getNearest ? DataPoint.None : getNearest.GetNearest(mouseLocation, renderDetails, float.MaxValue);
    }

    /// <summary>
    /// Compares only X distance to bar positions. Ties keep the earlier bar, and a plot with no
    /// bars returns null. For example, with the mouse at 2.4 and bars at 1, 2 and 3, the bar at 2
    /// wins.
    /// </summary>
    protected static Bar GetNearestBar(BarPlot barPlot, Coordinates mouseLocation)
    {
        Bar nearestBar = null;
        double mouseX = mouseLocation.X;

        foreach (var bar in barPlot.Bars)
        {
            if (nearestBar == null)
                nearestBar = bar;

            if (Math.Abs(mouseX - nearestBar.Position) > Math.Abs(mouseX - bar.Position))
                nearestBar = bar;
        }

        return nearestBar;
    }

    /// <summary>
    /// Calls <see cref="ScottPlot.Plot.Axes.AutoScale"/>
    /// </summary>
    protected void AutoScalePlot()
    {
        // Autoscaling is skipped unless a scatter, bar or SignalXY plottable exists.
        if (!PlotControl.Plot.PlottableList.Any(x => x is Scatter || x is BarPlot || x is SignalXY))
            return;

        PlotControl.Plot.Axes.AutoScale();
    }

    /// <summary>
    /// Calls <see cref="ScottPlot.Plot.ShowLegend"/> according to conditions
    /// </summary>
    protected void AutoSetLegend()
    {
        if (!PlotControl.Plot.Legend.IsVisible)
            return;

        // A visible legend is toggled when there is exactly one signal plot, more than 9 signal
        // plots, or any legend text longer than 15 characters.
        if (!(SignalPlots.Count <= 9 && !SignalPlots.Any(x => x is IHasLegendText hasLegendText && hasLegendText.LegendText.Length > 15)) || SignalPlots.Count == 1)
            ToggleLegendVis();
    }

    protected void HandleLineMoving(Coordinates mouseLocation)
    {
        // Only acts when the plottable being dragged is one of Lines.
        var horizontalLine = Lines.FirstOrDefault(x => _PlottableBeingDragged == x);

        if (horizontalLine == null)
            return;

        horizontalLine.Y = mouseLocation.Y;
        // The label shows the new height with two decimals, so 3.14159 becomes "3.14".
        horizontalLine.Text = $"{horizontalLine.Y:0.00}";

        RefreshPlot(true);
    }

    protected void HandleRightClickPan(Coordinates mouseLocation)
    {
        // The span only exists in limited mode, where right-drag zoom is off.
        if (FreeInteractionActive)
            return;

        // The first move after a right click creates the span from the stored X to the mouse X. It
        // then clears the stored point, so later moves only drag X2.
        if (_FirstRightClickPosition != null)
        {
            _HorizontalSpan = PlotControl.Plot.Add.HorizontalSpan(_FirstRightClickPosition.Value.X, mouseLocation.X);
            _HorizontalSpan.FillHatch = new ScottPlot.Hatches.Striped(ScottPlot.Hatches.StripeDirection.DiagonalUp);
            _HorizontalSpan.FillHatchColor = Colors.Red;

            _FirstRightClickPosition = null;
        }
        else
        {
            if (_HorizontalSpan == null) return;

            _HorizontalSpan.X2 = mouseLocation.X;

            RefreshPlot(true);
        }
    }

    /// <summary>
    /// Maps each date to the value of the X-axis data and pairs it with the corresponding value
    /// </summary>
    /// <param name="values">Values of the signal</param>
    /// <param name="dates">Dates of the signal</param>
    /// <param name="xValues">Values of the X-axis data</param>
    /// <param name="xDates">Dates of the X-axis data</param>
    /// <returns>X and Y values sorted by X</returns>
    public static (double[] xs, double[] ys) BuildXY(double[] values, double[] dates, double[] xValues, double[] xDates)
    {
        List<double> xs = new();
        List<double> ys = new();

        // Empty signal or X-axis values give empty arrays.
        if (xValues.Length == 0 || values.Length == 0)
            return (Array.Empty<double>(), Array.Empty<double>());

        int index = 0;
        // index walks values alongside dates, so values must be at least as long as dates.
        foreach (var date in dates)
        {
            var val = FindValue(xValues, xDates, date);
            // Dates with no X value, or whose X value is NaN or infinite, are dropped together
            // with their Y value.
            if (val != null && !double.IsNaN(val.Value) && !double.IsInfinity(val.Value))
            {
                xs.Add(val.Value);
                ys.Add(values[index]);
            }

            index++;
        }

        var xArr = xs.ToArray();
        var yArr = ys.ToArray();

        // Sorting keys and items together keeps each pair intact. For example, values [10,20] with
        // mapped xs [5,3] become xs [3,5] and ys [20,10].
        Array.Sort(xArr, yArr);

        return (xArr, yArr);
    }

    private static double? FindValue(double[] xValues, double[] xDates, double date)
    {
        // xDates must be ascending and as long as xValues. An exact hit returns its value, and a
        // miss returns the value at the next later date. For example, xDates [1,3] and date 2 give
        // ~index 1, so xValues[1] is returned. A date past the last one gives null.
        int index = Array.BinarySearch(xDates, date);

        if (index >= 0)
            return xValues[index];
        else
        {
            int indexOfClosestHigher = ~index;

            if (indexOfClosestHigher > xValues.Length - 1)
                return null;

            return xValues[indexOfClosestHigher];
        }
    }

    protected static string GetLegendTextFromPlottable(IPlottable plottable)
    {
        // Plottables without legend text give an empty string.
        string name = "";

        if (plottable is IHasLegendText hasLegendText) name = hasLegendText.LegendText;

        return name;
    }

    protected void StackUpPlottables()
    {
        // Stacking needs at least two series.
        if (StackedLinePlots.Count <= 1) return;

        // Every plottable except crosshairs is removed, because the stacked series are re-created
        // below.
        PlotControl.Plot.PlottableList.RemoveAll(x => x is not Crosshair);

        List<double> xsAll = new();

        foreach (var doubles in StackedLinePlots
                     .Where(x => x.Xs is not null)
                     .Select(x => x.Xs))
            xsAll.AddRange([.. doubles]);

        // The distinct, sorted union of all series' X values is the common grid every rebuilt
        // series is sampled on.
        xsAll = xsAll.Distinct().ToList();
        xsAll.Sort();

        var xDates = xsAll.ToArray();

        List<(StackedLinePlotContainer container, List<double> yNew)> adjustedPlots = new();

        foreach (var container in StackedLinePlots)
        {
            if (container.Xs is null || container.Ys is null) continue;

            List<double> ysAdjusted = new();

            foreach (var date in xDates)
            {
                // For each grid X, the index comes from DataHandler.FindIndexOfClosestLowerValue.
                // While only zeros have been added and the index is negative, 0 is padded.
                // Otherwise the Y at the index's absolute value is used, clamped to the last Y.
                var foundMatchingIndex = DataHandler.FindIndexOfClosestLowerValue(container.Xs, date);

                if (!ysAdjusted.Any(x => !x.IsZero()) && foundMatchingIndex < 0)
                {
                    ysAdjusted.Add(0);
                }
                else
                {
                    if (foundMatchingIndex >= container.Ys.Length)
                        ysAdjusted.Add(container.Ys[container.Ys.Length - 1]);
                    else
                        ysAdjusted.Add(container.Ys[Math.Abs(foundMatchingIndex)]);
                }
            }

            adjustedPlots.Add((container, ysAdjusted));
        }

        //Clear painted charts; the first one has to be the StackedLinePlot, selected by the user, which is to be used as base for others
        StackedLinePlots.Clear();

        // all counts containers with legend text and invisible counts the hidden ones, so all
        // minus invisible equals 1 marks the first visible series, which becomes the base.
        int all = 0;
        int invisible = 0;

        foreach (var adjusted in adjustedPlots)
        {
            if (adjusted.container.Plottable is not IHasLegendText legend)
                continue;

            all++;

            // Hidden series are kept as they were and are not added to any sum.
            if (!adjusted.container.IsVisible)
            {
                StackedLinePlots.Add(adjusted.container);
                invisible++;
                continue;
            }

            if (all - invisible == 1)
            {
                StackedLinePlots.Add(CreateStackedLineContainer(legend.LegendText, adjusted.container.Bez, adjusted.container.Unit, [.. adjusted.yNew], xDates));
                continue;
            }

            var currentValues = adjusted.yNew;

            // Later visible series add, point by point, the Ys of a visible series already
            // rebuilt. For example, base [1,2] and next [3,4] give [4,6], and SourceYs keeps
            // [3,4].
            var valuesToAdd = StackedLinePlots.Reverse().FirstOrDefault(x => x.IsVisible)?.Ys;
            if (valuesToAdd is null) continue;

            double[] result = [.. Enumerable.Range(0, currentValues.Count).Select(x => currentValues[x] + valuesToAdd[x])];

            var res = CreateStackedLineContainer(legend.LegendText, adjusted.container.Bez, adjusted.container.Unit, [.. result], xDates);
            res.SourceYs = [.. currentValues];
            StackedLinePlots.Add(res);
        }

        // Series and their markers are brought forward in reverse order, then the highlighted
        // point is placed on top of all of them.
        foreach (var container in StackedLinePlots.Reverse())
        {
            PlotControl.Plot.MoveToFront(container.Plottable);
            PlotControl.Plot.MoveToFront(container.Marker);
        }

        PlotControl.Plot.MoveToFront(HighlightedPoint);
    }
}
