/*
 * Event data pairing a boolean with the ScottPlot plottable it concerns; both are set once in the
 * constructor and have private setters.
 */
using ScottPlot;

using System;

namespace IxvaNor.Library.Events
{
    public class ContainerBoolChangedEventArgs : EventArgs
    {
        public ContainerBoolChangedEventArgs(bool value, IPlottable plottable)
        {
            Value = value;
            Plottable = plottable;
        }

        public bool Value { get; private set; }

        public IPlottable Plottable { get; private set; }
    }
}
