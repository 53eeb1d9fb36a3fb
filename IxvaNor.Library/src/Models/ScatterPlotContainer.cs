/*
 * Wraps one plotted series and its marker as an observable model. The toolkit's generated
 * properties raise change notifications, and the partial change hooks push colour and visibility
 * onto the ScottPlot objects. The hooks then re-raise those changes as container events that carry
 * the affected plottable. Assigning Ys recomputes the summary tuple. The constructor writes
 * backing fields directly, so none of these hooks run until a property is set afterwards.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using IxvaNor.Library.Events;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Services;
using ScottPlot;
using ScottPlot.Plottables;

namespace IxvaNor.Library.Models
{
    public partial class ScatterPlotContainer : ObservableObject, IPlotContainer
    {
        [ObservableProperty]
        private IPlottable _Plottable;

        [ObservableProperty]
        private Marker _Marker;

        [ObservableProperty]
        private string _NearestPointString = "No value";

        [ObservableProperty]
        private string _Unit;

        [ObservableProperty]
        private string _Bez;

        [ObservableProperty]
        private System.Drawing.Color _Color;

        /// <summary>
        /// Holds minimum, maximum, average and element count in that order; it stays null until Ys
        /// is first set to a non-null array.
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



        /// <summary>
        /// Fields are assigned directly, bypassing the generated setters, so the given colour is
        /// not applied to the signal, its visibility is not synced and no event fires here.
        /// </summary>
        public ScatterPlotContainer(SignalXY signal, Marker marker, Color color, bool isVisible, bool showLinearRegression, string unit = "", string bez = "")
        {
            _Color = ColorProvider.ConvertScottPlotToDrawing(color);
            _IsVisible = isVisible;
            _ShowLinearRegressionLine = showLinearRegression;
            _Plottable = signal;
            _Marker = marker;
            _Unit = unit;
            _Bez = bez;
        }

        #region Event

        /// <summary>
        /// Handlers receive ScottPlot colours, even though the Color property itself stores a
        /// System.Drawing colour.
        /// </summary>
        public event ContainerColorChangedEventHandler CustomColorChanged;

        protected void RaiseCustomColorChangedEvent(ScottPlot.Color newColor, ScottPlot.Color oldColor, IPlottable plottable)
        {
            CustomColorChanged?.Invoke(this, new ContainerColorChangedEventArgs(newColor, oldColor, plottable));
        }

        public event ContainerBoolChangedEventHandler VisChanged;

        protected void RaiseVisChangedEvent(bool value, IPlottable plottable)
        {
            VisChanged?.Invoke(this, new ContainerBoolChangedEventArgs(value, plottable));
        }
        public event ContainerBoolChangedEventHandler HasLinearRegressionChanged;

        protected void RaiseHasLinearRegressionChangedEvent(bool value, IPlottable plottable)
        {
            HasLinearRegressionChanged?.Invoke(this, new ContainerBoolChangedEventArgs(value, plottable));
        }
        #endregion
        #region On Value Changed

        /// <summary>
        /// Handles the <see cref="Color"/> property changed event.
        /// </summary>
        partial void OnColorChanged(System.Drawing.Color oldValue, System.Drawing.Color newValue)
        {
            // Both values are converted so that listeners get the old and new colour in ScottPlot
            // form.
            Color scottPlotNewColor = ColorProvider.ConvertDrawingToScottPlot(newValue);
            Color scottPlotOldColor = ColorProvider.ConvertDrawingToScottPlot(oldValue);
            // Only a SignalXY receives the colour; for any other plottable the event below still
            // fires, but the drawing is unchanged.
            if (Plottable is SignalXY signalXY)
            {
                signalXY.Color = scottPlotNewColor;
            }
            RaiseCustomColorChangedEvent(scottPlotNewColor, scottPlotOldColor, Plottable);
        }



        /// <summary>
        /// Handles the <see cref="Ys"/> property changed event.
        /// </summary>
        partial void OnYsChanged(double[]? oldValue, double[]? newValue)
        {

            // A null array is ignored, so the previous statistics remain in place.
            if (newValue == null) return;

            // Setting the generated property raises its own change notification; the fourth item
            // comes from LINQ Count, which equals the array length.
            MinMaxAvarage = new Tuple<double, double, double, int>(DataHandler.GetMin(newValue),
                                                                    DataHandler.GetMax(newValue),
                                                                    DataHandler.GetAverage(newValue),
                                                                    newValue.Count());
        }

        /// <summary>
        /// Handles the <see cref="IxvaNor.Library.Models.ScatterPlotContainer.IsVisible"/> property changed event.
        /// </summary>
        partial void OnIsVisibleChanged(bool value)
        {

            // Both Plottable and Marker must be non-null here; the generated setter calls this
            // hook only when the value actually changes.
            Plottable.IsVisible = value;
            Marker.IsVisible = value;
            RaiseVisChangedEvent(value, Plottable);
        }

        /// <summary>
        /// Handles the <see cref="ShowLinearRegressionLine"/> property changed event.
        /// </summary>
        partial void OnShowLinearRegressionLineChanged(bool value)
        {

            // Only forwards the flag; drawing or removing a regression line is left to
            // subscribers.
            RaiseHasLinearRegressionChangedEvent(value, Plottable);
        }
        #endregion
    }
}
