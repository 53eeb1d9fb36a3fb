/*
 * Wraps one ScottPlot plottable and its marker as an observable item with color, unit, label and
 * summary statistics. Setting IsVisible toggles plottable and marker, setting Color repaints
 * Scatter or SignalXY plottables, and setting SourceYs recomputes MinMaxAvarage. The visibility,
 * regression and color changes each raise their own event; the regression flag has no other effect
 * here.
 */
using CommunityToolkit.Mvvm.ComponentModel;

using ScottPlot;
using ScottPlot.Plottables;

using IxvaNor.Library.Events;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Services;

using System;
using System.Linq;

namespace IxvaNor.Library.Models
{
    public partial class StackedLinePlotContainer : ObservableObject, IPlotContainer
    {
        /// <summary>
        /// Backing fields are written directly, so no change handlers run: plottable and marker
        /// visibility are not set from isVisible and no events fire. The color is stored as
        /// System.Drawing and converted back on change.
        /// </summary>
        public StackedLinePlotContainer(IPlottable plottable, Marker marker, Color color, bool isVisible, bool showLinearRegression, string unit = "", string bez = "")
        {
            _IsVisible = isVisible;
            _ShowLinearRegressionLine = showLinearRegression;
            _Color = ColorProvider.ConvertScottPlotToDrawing(color);
            _Plottable = plottable;
            _Marker = marker;
            _Unit = unit;
            _Bez = bez;
        }

        #region Events

        /// <summary>
        /// Raised at the end of OnColorChanged, with both colors in ScottPlot form.
        /// </summary>
        public event ContainerColorChangedEventHandler? CustomColorChanged;
        protected void RaiseCustomColorChangedEvent(Color newColor, Color oldColor, IPlottable plottable)
        {
            CustomColorChanged?.Invoke(this, new ContainerColorChangedEventArgs(newColor, oldColor, plottable));
        }

        public event ContainerBoolChangedEventHandler? VisChanged;
        protected void RaiseVisChangedEvent(bool value, IPlottable plottable)
        {
            VisChanged?.Invoke(this, new ContainerBoolChangedEventArgs(value, plottable));
        }

        public event ContainerBoolChangedEventHandler? HasLinearRegressionChanged;
        protected void RaiseHasLinearRegressionChangedEvent(bool value, IPlottable plottable)
        {
            HasLinearRegressionChanged?.Invoke(this, new ContainerBoolChangedEventArgs(value, plottable));
        }

        #endregion

        #region Properties

        [ObservableProperty] private IPlottable _Plottable;
        [ObservableProperty] private Marker _Marker;
        [ObservableProperty] private string _NearestPointString = "No value";
        [ObservableProperty] private string _Unit;
        [ObservableProperty] private string _Bez;
        [ObservableProperty] private System.Drawing.Color _Color;
        /// <summary>
        /// Holds min, max, average and count of SourceYs, in that order; stays null until SourceYs
        /// is first set to a non-null array.
        /// </summary>
        [ObservableProperty] private System.Tuple<double, double, double, int> _MinMaxAvarage = null;
        [ObservableProperty] private double[] _Ys = null;
        [ObservableProperty] private double[] _Xs = null;
        [ObservableProperty] private double[] _SourceYs = null;
        [ObservableProperty] private bool _IsHighlighted = false;

        [ObservableProperty]
        private bool _IsVisible = false;
        /// <summary>
        /// Runs only when the generated setter sees a different value; plottable and marker are
        /// updated before subscribers are notified.
        /// </summary>
        partial void OnIsVisibleChanged(bool value)
        {
            Plottable.IsVisible = value;
            Marker.IsVisible = value;
            RaiseVisChangedEvent(value, Plottable);
        }

        [ObservableProperty]
        private bool _ShowLinearRegressionLine = false;
        /// <summary>
        /// Only notifies subscribers; drawing or removing a regression line is left to them.
        /// </summary>
        partial void OnShowLinearRegressionLineChanged(bool value)
        {
            RaiseHasLinearRegressionChangedEvent(value, Plottable);
        }

        #endregion

        #region Needed functions

        /// <summary>
        /// Scatter plots take the new color for both line and Y fill, SignalXY for its line; other
        /// plottable types keep their color, yet the event still fires.
        /// </summary>
        partial void OnColorChanged(System.Drawing.Color oldValue, System.Drawing.Color newValue)
        {
            var scottPlotColor = ColorProvider.ConvertDrawingToScottPlot(newValue);
            var scottPlotColorOld = ColorProvider.ConvertDrawingToScottPlot(oldValue);

            if (Plottable is ScottPlot.Plottables.Scatter scatter)
            {
                scatter.Color = scottPlotColor;
                scatter.FillYColor = scottPlotColor;
            }
            else if (Plottable is SignalXY signalXY)
            {
                signalXY.Color = scottPlotColor;
            }

            RaiseCustomColorChangedEvent(scottPlotColor, scottPlotColorOld, Plottable);
        }

        /// <summary>
        /// A null array keeps the previous statistics; otherwise [2, 4, 9] gives (2, 9, 5, 3).
        /// Arrays compare by reference, so refilling the same array and reassigning it does not
        /// recompute.
        /// </summary>
        partial void OnSourceYsChanged(double[] oldValue, double[] newValue)
        {
            if (newValue == null)
                return;

            MinMaxAvarage = new Tuple<double, double, double, int>(DataHandler.GetMin(newValue), DataHandler.GetMax(newValue), DataHandler.GetAverage(newValue), newValue.Count());
        }

        #endregion
    }
}
