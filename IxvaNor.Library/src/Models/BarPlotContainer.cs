/*
 * Wraps a ScottPlot bar plot and a separate highlighted bar as an observable model whose settable
 * properties drive the plot. Setting Color recolours the bar and raises CustomColorChanged with
 * the old and new ScottPlot colours. Setting IsVisible shows or hides both plottables and raises
 * VisChanged. Setting ShowLinearRegressionLine only raises HasLinearRegressionChanged, and
 * assigning Ys recomputes the summary in MinMaxAvarage. The constructor writes backing fields
 * directly, so none of these change hooks or events fire during construction.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ScottPlot;
using ScottPlot.Plottables;
using IxvaNor.Library.Events;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Services;


namespace IxvaNor.Library.Models
{
    public partial class BarPlotContainer : ObservableObject, IPlotContainer
    {
        #region Fields
        [ObservableProperty]
        private IPlottable _Plottable;

        [ObservableProperty]
        private BarPlot _HighlightedBar;

        [ObservableProperty]
        private string _NearestPointString = "No value";

        [ObservableProperty]
        private string _Unit;

        [ObservableProperty]
        private string _Bez;

        [ObservableProperty]
        private System.Drawing.Color _Color;

        /// <summary>
        /// Holds the min, max, average and element count of Ys, in that order; it stays null until
        /// a non-null array is assigned to Ys.
        /// </summary>
        [ObservableProperty]
        private Tuple<double, double, double, int> _MinMaxAvarage = null;

        [ObservableProperty]
        private double[] _Ys = null;

        [ObservableProperty]
        private double[] _Xs = null;

        [ObservableProperty]
        private bool _IsHighlighted = false;

        [ObservableProperty]
        private bool _IsVisible;

        [ObservableProperty]
        private bool _ShowLinearRegressionLine;
        #endregion

        #region Constructor
        public BarPlotContainer(BarPlot bar, BarPlot highlightedBar, Color color, bool isVisible, bool showLinearRegression, string unit = "", string bez = "")
        {
            // Kept as a System.Drawing colour; OnColorChanged converts it back to a ScottPlot
            // colour whenever it is applied to the bar.
            _Color = ColorProvider.ConvertScottPlotToDrawing(color);
            _IsVisible = isVisible;
            _ShowLinearRegressionLine = showLinearRegression;
            _Plottable = bar;
            _HighlightedBar = highlightedBar;
            _Unit = unit;
            _Bez = bez;
        }
        #endregion

        #region Events
        public event ContainerColorChangedEventHandler? CustomColorChanged;
        protected void RaiseCustomColorChangedEvent(Color newColor, Color oldColor, IPlottable plottable)
        {
            // Copying the delegate to a local before the null check means an unsubscribe from
            // another thread cannot null it between the check and the call.
            var handler = CustomColorChanged;

            if (handler != null)
                handler(this, new ContainerColorChangedEventArgs(newColor, oldColor, plottable));
        }

        public event ContainerBoolChangedEventHandler? VisChanged;
        protected void RaiseVisChangedEvent(bool value, IPlottable plottable)
        {
            var handler = VisChanged;

            if (handler != null)
                handler(this, new ContainerBoolChangedEventArgs(value, plottable));
        }

        public event ContainerBoolChangedEventHandler? HasLinearRegressionChanged;
        protected void RaiseHasLinearRegressionChangedEvent(bool value, IPlottable plottable)
        {
            var handler = HasLinearRegressionChanged;

            if (handler != null)
                handler(this, new ContainerBoolChangedEventArgs(value, plottable));
        }
        #endregion

        #region Propertychanged
        partial void OnColorChanged(System.Drawing.Color oldValue, System.Drawing.Color newValue)
        {
            Color plotColor = ColorProvider.ConvertDrawingToScottPlot(newValue);
            Color oldPlotColor = ColorProvider.ConvertDrawingToScottPlot(oldValue);

            // Only a BarPlot takes the new colour; for any other IPlottable the event is still
            // raised, but the plot itself is left unchanged.
            if (Plottable is BarPlot bar)
                bar.Color = plotColor;

            RaiseCustomColorChangedEvent(plotColor, oldPlotColor, Plottable);
        }


        partial void OnYsChanged(double[] oldValue, double[] newValue)
        {
            // A null array keeps the previous MinMaxAvarage rather than clearing it. For example,
            // assigning a three-element array sets the fourth tuple item to 3.
            if (newValue == null)
                return;

            MinMaxAvarage = new Tuple<double, double, double, int>(DataHandler.GetMin(newValue), DataHandler.GetMax(newValue), DataHandler.GetAverage(newValue), newValue.Count());
        }


        partial void OnIsVisibleChanged(bool value)
        {
            // Both Plottable and HighlightedBar must be non-null here, and the highlight is hidden
            // with the bar so it cannot stay visible on its own.
            Plottable.IsVisible = value;
            HighlightedBar.IsVisible = value;
            RaiseVisChangedEvent(value, Plottable);
        }


        partial void OnShowLinearRegressionLineChanged(bool value)
        {
            // Nothing is drawn or removed here; showing the regression line is left to the
            // subscribers of HasLinearRegressionChanged.
            RaiseHasLinearRegressionChangedEvent(value, Plottable);
        }
        #endregion
    }
}
