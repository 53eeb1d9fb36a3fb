/*
 * Holds a ScottPlot SignalXY plottable together with its X and Y arrays and a HasData flag; the
 * full constructor stores them exactly as given, without checking that they match.
 */
using ScottPlot.Plottables;

namespace IxvaNor.Library.Models
{
    public class SimpleSignalWrapper
    {
        public SimpleSignalWrapper(double[] xs, double[] ys, SignalXY signal, bool hasData)
        {
            Signal = signal;
            Xs = xs;
            Ys = ys;
            HasData = hasData;
        }

        /// <summary>
        /// Empty state: a signal over zero-length arrays, so Signal, Xs and Ys start non-null and
        /// HasData is false.
        /// </summary>
        public SimpleSignalWrapper()
        {
            Signal = new SignalXY(new ScottPlot.DataSources.SignalXYSourceDoubleArray([], []));
            Xs = [];
            Ys = [];
            HasData = false;
        }

        public SignalXY Signal { get; set; }
        public bool HasData { get; set; }
        public double[] Xs { get; set; }
        public double[] Ys { get; set; }
    }
}
