/*
 * Declares the event-handler delegate types and a statistics value type for the plot view model,
 * and implements the partial hooks that run when the matching properties change. The hooks keep
 * the plot in step with the properties. A title change redraws the title. Switching the stacked
 * performance mode regenerates the plot only for stacked line charts. Setting X data toggles
 * HasCustomXData. Changing the highlighted name restyles lines and markers. A free-interaction
 * change is passed to EvaluateInteraction.
 */
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Events;
using IxvaNor.Library.Models;
using ScottPlot.Plottables;
using SiMon_Classes;

namespace IxvaNor.Library.ViewModels.Base
{
    public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
    {
        #region Delegates

        public delegate void AddDkPressedEventHandler(object sender, EventArgs e);
        public delegate void OpenDkContextMenu(object sender, PlotContainerEventArgs e);
        public delegate void RefreshedEventHandler(object sender, EventArgs e);

        #endregion

        #region Events

        public delegate void MouseMoveEventHandler(object sender, MouseMoveEventArgs e);
        public delegate void DataKonfigEventHandler(object sender, DataKonfigEventArgs e);

        public delegate void FormulaEventHandler(object sender, FormulaEventArgs e);

        public delegate void CsvDataEventHandler(object sender, CsvDataEventArgs e);
        #endregion

        #region Helper Classes
        /// <summary>
        /// Immutable summary of one data series; Unit defaults to an empty string when not given.
        /// </summary>
        public readonly struct DataStats(string name, double min, double max, double avrg, int totalPoints, string unit = "")
        {
            public string Name { get; } = name;
            public string Unit { get; } = unit;
            public double Min { get; } = min;
            public double Max { get; } = max;
            public double Average { get; } = avrg;
            public int TotalPoints { get; } = totalPoints;
        }
        #endregion

        #region Hooks
        partial void OnTitleChanged(string value)
        {
            // An empty or whitespace title is replaced by the current local date and time.
            if(value.IsNullOrWhiteSpace())
                Title = DateTime.Now.ToString();

            PlotControl.Plot.Title(Title);
            RefreshPlot();
        }
        async partial void OnIsHighPerformanceStackedChanged(bool value)
        {
            // Regeneration runs only for stacked line charts; other chart types ignore the toggle.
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

            // Only SignalXY plottables are restyled: the old highlight goes back to width 1, the
            // new one gets width 2 and every signal marker is hidden.
            foreach (var plot in SignalPlots.Select(x => x.Plottable as SignalXY))
            {
                if (plot == null)
                    continue;

                // Because of else-if, when old and new names are equal, for example both "A", plot
                // "A" is reset to width 1 and not highlighted.
                if (hasOldValue && plot.LegendText == oldValue)
                {
                    plot.LineStyle.Width = 1;
                }
                else if(plot.LegendText == newValue)
                {
                    foreach (var signalContainer in SignalPlots)
                        signalContainer.Marker.IsVisible = false;

                    plot.LineStyle.Width = 2;
                }
            }

            SignalXY? signal = null;
            // Scatter entries swap between marker sizes 10/3 for normal and 13/5 for highlighted.
            foreach (var plot in ScatterPlots)
            {
                if (plot == null)
                    continue;

                signal = plot.Plottable as SignalXY;
                if (signal == null)
                    continue;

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

            // A single refresh after both passes redraws all style changes at once.
            RefreshPlot();
        }
        partial void OnFreeInteractionActiveChanged(bool value)
        {
            EvaluateInteraction(value);
        }
        #endregion
    }
}
