using IxvaNor.Library.Interfaces;

using System;

namespace IxvaNor.Library.Events
{
    /// <summary>
    /// EventArgs für Events, die sich auf einen IPlotContainer beziehen.
    /// </summary>
    public class PlotContainerEventArgs : EventArgs
    {
        /// <summary>
        /// The container the event concerns.
        /// </summary>
        public IPlotContainer PlotContainer { get; }

        public PlotContainerEventArgs(IPlotContainer plotContainer)
        {
            PlotContainer = plotContainer;
        }
    }
}
