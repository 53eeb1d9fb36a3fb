using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Events;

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
        /// Immutable summary of one data series. Unit defaults to an empty string when the caller
        /// gives none.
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
    }
}
