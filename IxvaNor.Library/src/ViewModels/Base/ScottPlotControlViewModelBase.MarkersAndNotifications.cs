/*
 * Adds the marker, line and notification side of the plot view model. It raises the public events,
 * builds the context menu that edits a horizontal line, and adds regression lines and a crosshair
 * to the ScottPlot plot. Mouse handling starts at MoveMarker, which dispatches by chart kind; each
 * handler finds the nearest data point, writes a NearestPointString and marker position onto the
 * series container, places HighlightedPoint, then calls RefreshPlot(false). Several paths branch
 * on HighlightedDKString: when it is set, only the series whose legend text equals it is used.
 * Drag state is broadcast through _Messenger, and notifications pick English or German text from
 * AppSettings.
 */
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot;
using ScottPlot.Plottables;
using ScottPlot.Statistics;
using SiMon_Classes;
using SiMon_Common.Extensions;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.Services;

namespace IxvaNor.Library.ViewModels.Base;

public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
{
    /// <summary>
    /// Optional crosshair color; null keeps the color ScottPlot gives the crosshair. It is read
    /// only when AddHighlightingLine creates a crosshair, so a later change does not recolor an
    /// existing one.
    /// </summary>
    private Color? _HighlightingLineColor;
    public Color? HighlightingLineColor
    {
        get => _HighlightingLineColor;
        set => _HighlightingLineColor = value;
    }

    #region Events

    public event AddDkPressedEventHandler AddDkPressed;
    /// <summary>
    /// The raise methods use null-conditional invocation, so raising an event with no subscribers
    /// does nothing.
    /// </summary>
    protected void RaiseAddDkPressedEvent()
    {
        AddDkPressed?.Invoke(this, new EventArgs());
    }

    public event RefreshedEventHandler Refreshed;
    protected void RaiseRefreshedEvent()
    {
        Refreshed?.Invoke(this, new EventArgs());
    }

    public event DataKonfigEventHandler PopOutPressedDK;
    public event FormulaEventHandler PopOutPressedFormula;
    public event CsvDataEventHandler PopOutPressedCsvData;

    /// <summary>
    /// The three overloads share a name but each fires its own event, chosen by the kind of source:
    /// data configuration, formula or CSV import. A subscriber must attach to the event matching
    /// the source it cares about.
    /// </summary>
    protected void RaisePopOutPressedEvent(clsDataKonfig dk)
    {
        PopOutPressedDK?.Invoke(this, new DataKonfigEventArgs(dk));
    }

    protected void RaisePopOutPressedEvent(FormulaInstance formula)
    {
        PopOutPressedFormula?.Invoke(this, new FormulaEventArgs(formula));
    }

    protected void RaisePopOutPressedEvent(CsvImportData csvData)
    {
        PopOutPressedCsvData?.Invoke(this, new CsvDataEventArgs(csvData));
    }

    public event MouseMoveEventHandler CustomMouseMove;

    protected void RaiseCustomMouseMoveEvent(Coordinates cords)
    {
        CustomMouseMove?.Invoke(this, new MouseMoveEventArgs(cords));
    }

    #endregion Events

    /// <summary>
    /// Replaces the whole context menu with line-editing commands for the given line, and does
    /// nothing when the control has no menu. Each snap item gathers the signal, stacked line, bar
    /// and scatter containers into one list when it is clicked. It therefore works on the series
    /// present at click time, not those present when the menu was built.
    /// </summary>
    protected void SetMenuToHorizontalLineEdit(HorizontalLine line)
    {
        if (PlotControl.Menu == null)
            return;

        PlotControl.Menu.Clear();
        PlotControl.Menu.Add(LanguageProvider.VVdelete05, (plotControl) => RemoveLine(line));
        PlotControl.Menu.AddSeparator();
        // Snap to top: with a highlighted variable, only plots whose legend text matches count,
        // and if several match, the last one in list order wins rather than the largest. Otherwise
        // the highest value across every non-empty series is used; series [1,4] and [7,2] give 7.
        PlotControl.Menu.Add(LanguageProvider.VVsnapTop, (plotControl) =>
        {
            double? maxYValue = null;
            List<IPlotContainer> allPlots = [];

            allPlots.AddRange(SignalPlots);
            allPlots.AddRange(StackedLinePlots);
            allPlots.AddRange(BarPlots);
            allPlots.AddRange(ScatterPlots);

            if (!string.IsNullOrEmpty(HighlightedDKString))
            {
                foreach (IPlotContainer plot in allPlots)
                {
                    if (plot is IHasLegendText hasLegendText && hasLegendText.LegendText == HighlightedDKString && plot.Ys is not null && plot.Ys.Length > 0)
                        maxYValue = plot.Ys.Max();
                }
            }
            else
            {
                // Empty Ys arrays are filtered out because Max throws on an empty sequence.
                foreach (double[] values in allPlots.Where(x => x.Ys is not null && x.Ys.Length > 0).Select(x => x.Ys))
                {
                    if (maxYValue is null || maxYValue < values.Max())
                        maxYValue = values.Max();
                }
            }

            // If no series had values, Y stays where it was, but the label is still rewritten and
            // the plot refreshed.
            if (maxYValue is not null)
                line.Y = maxYValue.Value;

            // The label shows two decimals, so 12.345 becomes 12.35, written with the current
            // culture's decimal separator.
            line.Text = $"{line.Y:0.00}";

            RefreshPlot();
        });

        // Snap to average concatenates the values of all matching series into one array and
        // averages that. Longer series therefore weigh more: [1,2] and [6] give (1+2+6)/3 = 3, not
        // the mean of the two series means.
        PlotControl.Menu.Add(LanguageProvider.VVsnapAver, (plotControl) =>
        {
            double[] valuesForLine = [];
            List<IPlotContainer> allPlots = [];

            allPlots.AddRange(SignalPlots);
            allPlots.AddRange(StackedLinePlots);
            allPlots.AddRange(BarPlots);
            allPlots.AddRange(ScatterPlots);

            if (!string.IsNullOrEmpty(HighlightedDKString))
            {
                foreach (IPlotContainer plot in allPlots)
                {
                    if (plot is IHasLegendText hasLegendText && hasLegendText.LegendText == HighlightedDKString && plot.Ys is not null)
                        valuesForLine = [.. valuesForLine, .. plot.Ys];
                }
            }
            else
            {
                foreach (double[] values in allPlots.Where(x => x.Ys is not null).Select(x => x.Ys))
                {
                    valuesForLine = [.. valuesForLine, .. values];
                }
            }

            // Average throws on an empty sequence, so with no values the line and its label stay
            // untouched and no refresh happens.
            if (valuesForLine.Length == 0)
                return;

            line.Y = valuesForLine.Average();
            line.Text = $"{line.Y:0.00}";
            RefreshPlot();
        });
        // Snap to bottom mirrors snap to top using Min. Unlike snap to top, when nothing is found
        // it returns before touching the label or refreshing.
        PlotControl.Menu.Add(LanguageProvider.VVsnapBot, (plotControl) =>
        {
            double? minYValue = null;
            List<IPlotContainer> allPlots = [];

            allPlots.AddRange(SignalPlots);
            allPlots.AddRange(StackedLinePlots);
            allPlots.AddRange(BarPlots);
            allPlots.AddRange(ScatterPlots);

            if (!string.IsNullOrEmpty(HighlightedDKString))
            {
                foreach (IPlotContainer plot in allPlots)
                {
                    if (plot is IHasLegendText hasLegendText && hasLegendText.LegendText == HighlightedDKString && plot.Ys is not null && plot.Ys.Length > 0)
                        minYValue = plot.Ys.Min();
                }
            }
            else
            {
                foreach (double[] values in allPlots.Where(x => x.Ys is not null && x.Ys.Length > 0).Select(x => x.Ys))
                {
                    if (minYValue is null || minYValue > values.Min())
                        minYValue = values.Min();
                }
            }

            if (minYValue is null)
                return;

            if (minYValue is not null)
                line.Y = minYValue.Value;

            line.Text = $"{line.Y:0.00}";

            RefreshPlot();
        });
        PlotControl.Menu.AddSeparator();
        // CloseAllPopups resets LinePositionText and LineToChange, so it must run before they are
        // set here. In the reverse order the popup would open showing "0" with no line recorded.
        PlotControl.Menu.Add(LanguageProvider.VVchangePosition, (plotControl) =>
        {
            CloseAllPopups();
            LinePositionText = $"{line.Y:0.00}";
            LinePositionPopupIsOpen = true;
            LineToChange = line;
        });
    }

    /// <summary>
    /// Sets the marker size and redraws at once, which also raises Refreshed.
    /// </summary>
    protected void SetMarkerSize(IHasMarker hasMarker, int size)
    {
        hasMarker.MarkerSize = size;
        RefreshPlot();
    }

    /// <summary>
    /// Rebuilds every horizontal line by re-adding each one through AddLine(false), handing over
    /// its Y value via the LineYValue property. The snapshot taken by ToList is needed because
    /// Lines is cleared before the loop runs.
    /// </summary>
    protected void RegenerateConstants()
    {
        var lines = Lines.ToList();
        Lines.Clear();

        foreach (HorizontalLine line in lines)
        {
            // double.ToString follows the current culture, so 3.5 may come out as "3,5"; the comma
            // is swapped for a dot so LineYValue always carries a dot separator.
            LineYValue = line.Y.ToString().Replace(',', '.');
            AddLine(false);
        }
    }

    /// <summary>
    /// Draws a dashed line, width 2, in the series' color from the fitted value at the first X to
    /// the fitted value at the last X, and stores it in _LinearRegressions under the series' legend
    /// text. It returns quietly when the container is null, has no legend text, or lacks Xs or Ys.
    /// ShowLinearRegressionLine is set only after those checks pass.
    /// </summary>
    protected void AddLinearRegression(IPlotContainer plotContainer)
    {
        if (plotContainer is null || plotContainer.Plottable is not IHasLegendText hasLegendText || plotContainer.Xs is null || plotContainer.Ys is null)
            return;

        plotContainer.ShowLinearRegressionLine = true;

        double[] xValues, yValues;

        // NaN Y values are removed together with their X values before fitting, since a single NaN
        // would make the fitted slope and intercept NaN. Arrays without NaN are passed on as they
        // are.
        if (plotContainer.Ys.Any(x => double.IsNaN(x)))
        {
            (xValues, yValues) = ClearNaNValues(plotContainer.Xs, plotContainer.Ys);
        }
        else
        {
            xValues = plotContainer.Xs;
            yValues = plotContainer.Ys;
        }

        var linearRegression = new LinearRegression(xValues, yValues);
        // The first and last array elements are used, not the minimum and maximum. For ascending
        // Xs such as time series, this spans the full X range.
        double xStart = xValues.FirstOrDefault();
        double xEnd = xValues.LastOrDefault();
        Coordinates start = new(xStart, linearRegression.GetValue(xStart));
        Coordinates end = new(xEnd, linearRegression.GetValue(xEnd));
        var linePlot = PlotControl.Plot.Add.Line(start, end);
        linePlot.Color = ColorProvider.ConvertDrawingToScottPlot(plotContainer.Color);
        linePlot.MarkerSize = 0;
        linePlot.LineWidth = 2;
        linePlot.LinePattern = LinePattern.Dashed;
        _LinearRegressions.Add(hasLegendText.LegendText, linePlot);
    }

    /// <summary>
    /// Clears the NaN from the given array.
    /// Also removes the corresponding value from the other array,
    /// on the same position.
    /// </summary>
    public static (double[], double[]) ClearNaNValues(double[] xs, double[] ys)
    {
        var newXValues = new List<double>();
        var newYValues = new List<double>();

        // The loop runs over xs.Length and indexes ys with the same i, so ys must be at least as
        // long as xs. Only Y is tested, so an X that is NaN is kept. For example, xs [1,2,3] with
        // ys [5,NaN,7] gives ([1,3], [5,7]).
        for (int i = 0; i < xs.Length; i++)
        {
            if (double.IsNaN(ys[i]))
                continue;

            newXValues.Add(xs[i]);
            newYValues.Add(ys[i]);
        }

        return (newXValues.ToArray(), newYValues.ToArray());
    }

    /// <summary>
    /// Creates a crosshair at the origin with only the vertical line shown, so it marks an X
    /// position; the mouse handlers later set its Position. The color is applied only when
    /// HighlightingLineColor has a value.
    /// </summary>
    protected Crosshair AddHighlightingLine()
    {
        Crosshair crosshair = PlotControl.Plot.Add.Crosshair(0, 0);

        if (HighlightingLineColor is not null)
            crosshair.LineColor = HighlightingLineColor.Value;

        crosshair.VerticalLine.IsVisible = true;
        crosshair.HorizontalLine.IsVisible = false;

        return crosshair;
    }

    /// <summary>
    /// Redraws the control and, unless raiseEvent is false, notifies Refreshed subscribers. The
    /// mouse-move handlers pass false so hover redraws do not notify.
    /// </summary>
    public void RefreshPlot(bool raiseEvent = true)
    {
        PlotControl.Refresh();

        if (raiseEvent)
            RaiseRefreshedEvent();
    }

    /// <summary>
    /// The chart flags are checked independently, not as alternatives. If more than one is true,
    /// each matching handler runs and the plot is redrawn once per handler.
    /// </summary>
    public void MoveMarker(Coordinates mouseLocation)
    {
        if (IsLineChart)
            MoveMarkerForSignals(mouseLocation);

        if (IsBarChart)
            MoveMarkerForBars(mouseLocation);

        if (IsStackedLineChart)
            MoveMarkerForStackedLine(mouseLocation);

        if (IsScatterChart)
            MoveMarkerForScatter(mouseLocation);
    }

    /// <summary>
    /// Needs both a plot and the HighlightedPoint crosshair; without either it does nothing.
    /// </summary>
    private void MoveMarkerForSignals(Coordinates mouseLocation)
    {
        if (PlotControl.Plot is null || HighlightedPoint is null)
            return;

        // With no highlighted variable, every visible series gets its own marker at its nearest
        // point, while the crosshair follows the raw mouse position.
        if (string.IsNullOrEmpty(HighlightedDKString))
        {
            foreach (SignalPlotContainer plotContainer in SignalPlots)
            {
                // A series that is hidden or has no values gets both its line and its marker
                // hidden.
                if (!plotContainer.Plottable.IsVisible || plotContainer.Ys.IsNullOrEmpty())
                {
                    plotContainer.Plottable.IsVisible = false;
                    plotContainer.Marker.IsVisible = false;
                    continue;
                }

                var nearestCords = GetNearestPointX(plotContainer.Plottable, mouseLocation, PlotControl.Plot.LastRender);

                // A non-real result leaves that series' marker and text as they were after the
                // previous move.
                if (!nearestCords.IsReal)
                {
                    continue;
                }

                // X values are OLE Automation dates, so FromOADate turns them back into DateTime.
                // In this mode the label uses the long time format (T); the highlighted mode below
                // uses general date with short time (g).
                var dateTime = DateTime.FromOADate(nearestCords.X);
                plotContainer.NearestPointString = $"{dateTime:T} | {nearestCords.Y} {plotContainer.Unit}";

                plotContainer.Marker.IsVisible = true;
                plotContainer.Marker.Location = nearestCords.Coordinates;
            }

            HighlightedPoint.IsVisible = true;
            HighlightedPoint.Position = mouseLocation;

            RefreshPlot(false);
        }
        else
        {
            //Find the plot whose legend text matches the highlighted variable
            var sigPlotContainer = SignalPlots.FirstOrDefault(x => (x.Plottable as IHasLegendText)?.LegendText == HighlightedDKString);

            // When no series matches the highlighted name, nothing changes, not even the
            // crosshair.
            if (sigPlotContainer is null)
                return;

            // For a hidden highlighted series, its marker and the crosshair's horizontal line are
            // hidden, but the crosshair keeps its last position.
            if (!sigPlotContainer.Plottable.IsVisible)
            {
                sigPlotContainer.Marker.IsVisible = false;
                HighlightedPoint.HorizontalLine.IsVisible = false;
                RefreshPlot(false);
            }
            else
            {
                var nearestCords = GetNearestPointX(sigPlotContainer.Plottable, mouseLocation, PlotControl.Plot.LastRender);

                if (!nearestCords.IsReal)
                    return;

                // In highlighted mode the crosshair snaps to the data point instead of following
                // the mouse.
                HighlightedPoint.IsVisible = true;
                HighlightedPoint.Position = nearestCords.Coordinates;

                sigPlotContainer.Marker.Location = nearestCords.Coordinates;
                sigPlotContainer.Marker.IsVisible = true;

                var dateTime = DateTime.FromOADate(nearestCords.X);
                sigPlotContainer.NearestPointString = $"{dateTime:g} | {nearestCords.Y} {sigPlotContainer.Unit}";

                RefreshPlot(false);
            }
        }
    }

    /// <summary>
    /// Bars have no point marker. Instead, each BarPlotContainer holds a separate HighlightedBar
    /// plottable, and its first bar is copied over the bar nearest the mouse.
    /// </summary>
    private void MoveMarkerForBars(Coordinates mouseLocation)
    {
        if (PlotControl.Plot is null || HighlightedPoint is null)
            return;

        foreach (BarPlotContainer barPlotContainer in BarPlots)
        {
            if (!barPlotContainer.Plottable.IsVisible || barPlotContainer.Ys.IsNullOrEmpty())
            {
                barPlotContainer.Plottable.IsVisible = false;
                barPlotContainer.HighlightedBar.IsVisible = false;
                continue;
            }

            // Only containers whose Plottable is a BarPlot can be searched for a nearest bar;
            // others are skipped.
            if (!(barPlotContainer.Plottable is BarPlot barPlot))
            {
                continue;
            }

            Bar bar = GetNearestBar(barPlot, mouseLocation);

            if (bar is null)
            {
                continue;
            }

            // Bar positions are OLE Automation dates, like the X values of the line series.
            var dateTime = DateTime.FromOADate(bar.Position);
            barPlotContainer.NearestPointString = $"{dateTime:T} | {bar.Value} {barPlotContainer.Unit}";

            barPlotContainer.HighlightedBar.IsVisible = true;

            // If HighlightedBar holds no bars, it has already been made visible but is not moved.
            var highlightBar = barPlotContainer.HighlightedBar.Bars.FirstOrDefault();

            if (highlightBar is null)
            {
                continue;
            }

            // Bringing the highlight to the front keeps it drawn above the real bars, so the copy
            // is not hidden behind the bar it covers.
            PlotControl.Plot.MoveToFront(barPlotContainer.HighlightedBar);

            // Copying position, value and size makes the highlight cover exactly the nearest bar.
            highlightBar.Position = bar.Position;
            highlightBar.Value = bar.Value;
            highlightBar.Size = bar.Size;
        }

        HighlightedPoint.IsVisible = true;
        HighlightedPoint.Position = mouseLocation;

        RefreshPlot(false);
    }

    /// <summary>
    /// Visibility is read and set on the container here, not on its Plottable as in the other
    /// handlers.
    /// </summary>
    private void MoveMarkerForStackedLine(Coordinates mouseLocation)
    {
        if (PlotControl.Plot is null || HighlightedPoint is null)
            return;

        foreach (StackedLinePlotContainer plotContainer in StackedLinePlots)
        {
            if (!plotContainer.IsVisible || plotContainer.Ys.IsNullOrEmpty())
            {
                plotContainer.IsVisible = false;
                plotContainer.Marker.IsVisible = false;
                continue;
            }

            var nearestCords = GetNearestPointX(plotContainer.Plottable, mouseLocation, PlotControl.Plot.LastRender);

            if (!nearestCords.IsReal)
            {
                continue;
            }

            var dateTime = DateTime.FromOADate(nearestCords.X);

            // The marker stays at the plotted point, but the label shows the matching value from
            // SourceYs when that array exists, rather than the plotted Y. If the index lies beyond
            // SourceYs, for example index 5 with 5 source values, the plotted Y is shown.
            double? yValue = nearestCords.Y;
            if (plotContainer.SourceYs != null)
            {
                int pointIndex = nearestCords.Index;
                if (pointIndex < plotContainer.SourceYs.Length)
                    yValue = plotContainer.SourceYs[pointIndex];
            }

            plotContainer.NearestPointString = $"{dateTime:T} | {yValue} {plotContainer.Unit}";

            plotContainer.Marker.IsVisible = true;
            plotContainer.Marker.Location = nearestCords.Coordinates;
        }

        HighlightedPoint.IsVisible = true;
        HighlightedPoint.Position = mouseLocation;

        RefreshPlot(false);
    }

    /// <summary>
    /// Uses the same two modes as the signal handler, but finds the point with GetNearestPoint
    /// instead of GetNearestPointX.
    /// </summary>
    private void MoveMarkerForScatter(Coordinates mouseLocation)
    {
        if (PlotControl.Plot is null || HighlightedPoint is null)
            return;

        if (string.IsNullOrEmpty(HighlightedDKString))
        {
            foreach (ScatterPlotContainer plotContainer in ScatterPlots)
            {
                if (!plotContainer.Plottable.IsVisible || plotContainer.Ys.IsNullOrEmpty())
                {
                    plotContainer.Plottable.IsVisible = false;
                    plotContainer.Marker.IsVisible = false;
                    continue;
                }

                var nearestCords = GetNearestPoint(plotContainer.Plottable, mouseLocation, PlotControl.Plot.LastRender);

                if (!nearestCords.IsReal)
                {
                    continue;
                }

                var dateTime = DateTime.FromOADate(nearestCords.X);
                plotContainer.NearestPointString = $"{dateTime:T} | {nearestCords.Y} {plotContainer.Unit}";

                plotContainer.Marker.IsVisible = true;
                plotContainer.Marker.Location = nearestCords.Coordinates;
            }

            HighlightedPoint.IsVisible = true;
            HighlightedPoint.Position = mouseLocation;

            RefreshPlot(false);
        }
        else
        {
            //Find the plot whose legend text matches the highlighted variable
            var scatterPlotContainer = ScatterPlots.FirstOrDefault(x => (x.Plottable as IHasLegendText)?.LegendText == HighlightedDKString);

            if (scatterPlotContainer is null)
                return;

            if (!scatterPlotContainer.Plottable.IsVisible)
            {
                scatterPlotContainer.Marker.IsVisible = false;
                HighlightedPoint.HorizontalLine.IsVisible = false;
                RefreshPlot(false);
            }
            else
            {
                var nearestCords = GetNearestPoint(scatterPlotContainer.Plottable, mouseLocation, PlotControl.Plot.LastRender);

                if (!nearestCords.IsReal)
                    return;

                HighlightedPoint.IsVisible = true;
                HighlightedPoint.Position = nearestCords.Coordinates;

                scatterPlotContainer.Marker.Location = nearestCords.Coordinates;
                scatterPlotContainer.Marker.IsVisible = true;

                var dateTime = DateTime.FromOADate(nearestCords.X);
                scatterPlotContainer.NearestPointString = $"{dateTime:g} | {nearestCords.Y} {scatterPlotContainer.Unit}";

                RefreshPlot(false);
            }
        }
    }

    /// <summary>
    /// Broadcasts the dragged item's name to other recipients on _Messenger; the overloads differ
    /// only in which property supplies the name. StopDragginFromSelf sends a finish message that
    /// carries no name.
    /// </summary>
    public void StartDragginFromSelf(clsDataKonfig dk)
    {
        _Messenger.Send(new DragStartedMessage(dk.sName));
    }

    public void StartDragginFromSelf(FormulaInstance formula)
    {
        _Messenger.Send(new DragStartedMessage(formula.Name));
    }

    public void StartDragginFromSelf(CsvImportData csvImportData)
    {
        _Messenger.Send(new DragStartedMessage(csvImportData.Name));
    }

    public void StopDragginFromSelf()
    {
        _Messenger.Send(new DragFinishedMessage());
    }

    /// <summary>
    /// Hides every popup and resets the line-position state to "0" with no line. It is virtual, so
    /// derived classes may override it.
    /// </summary>
    protected virtual void CloseAllPopups()
    {
        VariableSelectionVisibility = false;
        PopUpIsOpen = false;
        ColorSelectionVisibility = false;
        CurrentColorSelectedContainer = null;
        TimeSpanPickerIsOpen = false;
        LinePositionText = "0";
        LinePositionPopupIsOpen = false;
        LineToChange = null;
        LinearRegressionPopupIsOpen = false;
    }

    /// <summary>
    /// Any language other than English gets the German text. This error is shown regardless of
    /// ShowInfoNotifications, and nothing is shown when NotificationService is null.
    /// </summary>
    protected void ShowFromToDatesNotValidNotification()
    {
        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowError("", "From date cannot be larger than to date", TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowError("", "Von-Datum darf nicht größer als das Bis-Datum sein", TextNotificationArgs.Headerless);
    }

    /// <summary>
    /// Success and information messages are suppressed when ShowInfoNotifications is off.
    /// </summary>
    protected void ShowAddDkNotification()
    {
        if (!AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", "Datakonfig added", TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", "Datakonfig hinzugefügt", TextNotificationArgs.Headerless);
    }

    protected void ShowAddFormulaNotification()
    {
        if (!AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", "Formula added", TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", "Formel hinzugefügt", TextNotificationArgs.Headerless);
    }

    protected void ShowAddCsvNotification()
    {
        if (!AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", "CSV added", TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", "CSV hinzugefügt", TextNotificationArgs.Headerless);
    }

    /// <summary>
    /// Shown only when the caller asks for it and info notifications are enabled; Title is prefixed
    /// to the message.
    /// </summary>
    protected void ShowRegenNotification(bool showNotification)
    {
        if (!showNotification || !AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", Title + " regenerated", TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", Title + " neu generiert", TextNotificationArgs.Headerless);
    }

    /// <summary>
    /// The caller supplies both translations; English is used only for AppLanguage.English, and
    /// German for every other language.
    /// </summary>
    protected void ShowGenericInformation(string english, string german)
    {
        if (!AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowInformation("", english, TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowInformation("", german, TextNotificationArgs.Headerless);
    }

    protected void ShowGenericSuccess(string english, string german)
    {
        if (!AppSettings.ShowInfoNotifications)
            return;

        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", english, TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", german, TextNotificationArgs.Headerless);
    }

    /// <summary>
    /// Errors skip the ShowInfoNotifications check, so they appear even when info messages are
    /// turned off.
    /// </summary>
    protected void ShowGenericError(string english, string german)
    {
        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowError("", english, TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowError("", german, TextNotificationArgs.Headerless);
    }
}
