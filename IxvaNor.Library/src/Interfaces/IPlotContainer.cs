/*
 * Wraps one ScottPlot plottable with its X and Y arrays, display strings, unit and color. It also
 * carries flags for visibility, highlight and a linear regression line. Events report changes to
 * the color, the visibility and the regression flag.
 */
using ScottPlot;
using IxvaNor.Library.Events.Handler;
using System.Drawing;

namespace IxvaNor.Library.Interfaces
{
    public interface IPlotContainer
    {
        ScottPlot.IPlottable Plottable { get; set; }
        string NearestPointString { get; set; }
        string Unit { get; set; }
        string Bez { get; set; }
        System.Drawing.Color Color { get; set; }
        Tuple<double, double, double, int> MinMaxAvarage { get; set; }
        double[] Ys { get; set; }
        double[] Xs { get; set; }
        bool IsHighlighted { get; set; }
        bool IsVisible { get; set; }
        bool ShowLinearRegressionLine { get; set; }

        event ContainerColorChangedEventHandler CustomColorChanged;

        event ContainerBoolChangedEventHandler VisChanged;
        event ContainerBoolChangedEventHandler HasLinearRegressionChanged;
    }
}
