/*
 * Event data for a plottable's color change, carrying the new and previous colors so handlers can
 * compare or revert them; all values are fixed at construction.
 */
using ScottPlot;

using System;

namespace IxvaNor.Library.Events
{
    public class ContainerColorChangedEventArgs : EventArgs
    {
        public ContainerColorChangedEventArgs(Color newColor, Color oldColor, IPlottable plottable)
        {
            NewColor = newColor;
            OldColor = oldColor;
            Plottable = plottable;
        }

        public Color NewColor { get; private set; }

        public Color OldColor { get; private set; }

        public IPlottable Plottable { get; private set; }
    }
}
