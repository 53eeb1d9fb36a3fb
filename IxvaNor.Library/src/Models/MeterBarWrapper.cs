/*
 * Bundles a meter instance, its fetched result, the ScottPlot plottable drawn for it and an
 * optional color. The toolkit turns the field into an observable IsBarChart property that defaults
 * to true.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ScottPlot;
using System.Drawing;

namespace IxvaNor.Library.Models
{
    public partial class MeterBarWrapper(MeterInstance? meterInstance, FetchingResult fetchingResult, IPlottable plottable): ObservableObject
    {

        public MeterInstance? MeterInstance { get; set; } = meterInstance;
        public FetchingResult FetchingResult { get; set; } = fetchingResult;
        public IPlottable Plottable { get; set; } = plottable;
        public System.Drawing.Color? Color { get; set; }



        /// <summary>
        /// The source generator creates an IsBarChart property from this field, and setting it
        /// raises change notifications.
        /// </summary>
        [ObservableProperty()]
        private bool _IsBarChart = true;
    }
}
