/*
 * Captures the state of an analysis view model as a DiagramData object. The general InitializeData
 * tests the wrapper's type and forwards it to the overload for that kind of wrapper, which fills a
 * new instance with the title, the height and that kind's own settings. Anything an overload does
 * not set keeps its field default, so only one group of settings is filled in for each kind. A
 * wrapper of none of the handled types yields null.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using SiMon_Classes;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels;
using IxvaNor.Library.ViewModels.Base;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace IxvaNor.Library.Models
{
    public partial class DiagramData : ObservableObject
    {
        /// <summary>
        /// The type checks run in a fixed order and the first match wins. Example: a ScottPlot
        /// wrapper never reaches the dashboard check.
        /// </summary>
        public static DiagramData InitializeData(IAnalysationViewModel wrapper, IDashboardElementFactory dashboardElementFactory)
        {

            if (wrapper is ScottPlotControlViewModelBase wrapper2){
                return InitializeData(wrapper2);
            }

            // If a dashboard wrapper comes with a null factory, this branch is skipped and the
            // wrapper goes on to the meter check. It then returns null unless it also matches that
            // type.
            if (wrapper is DashControlViewModelBase wrapper3 && dashboardElementFactory != null)
            {
                return InitializeData(wrapper3, dashboardElementFactory);
            }
            if (wrapper is MeterAnalasysControlViewModelBase wrapper4)
            {
                return InitializeData(wrapper4);
            }

            return null;
        }
        public static DiagramData InitializeData(DashControlViewModelBase wrapper, IDashboardElementFactory dashboardElementFactory)
        {
            // Each dashboard element is turned into its data form by the factory, and the elements
            // keep their order.
            List<BaseDashboardElementData> dashData = wrapper.DashboardElements.Select(x => dashboardElementFactory.GetDashboardElementDataFromElement(x)).ToList();

            return new DiagramData
            {
                Title = wrapper.Title,
                Height = wrapper.Height,
                DashboardElements = dashData
            };
        }
        /// <summary>
        /// Fills in only the meter and aggregation fields. The dashboard and chart fields keep
        /// their defaults.
        /// </summary>
        public static DiagramData InitializeData(MeterAnalasysControlViewModelBase wrapper)
        {
           
            // ToList builds a new list, so adding meters to the wrapper later does not change this
            // list. The meter objects themselves are not duplicated.
            return new DiagramData
            {
                Title = wrapper.Title,
                Height = wrapper.Height,
                MeterElements = wrapper.Meters.ToList(),
                SelectedAggregationLevel = wrapper.SelectedAggregationLevel,
                AllTimeIsSelected = wrapper.AllTimeIsSelected,
                YearsIsSelected = wrapper.YearsIsSelected,
                MonthsIsSelected = wrapper.MonthsIsSelected,
                DaysIsSelected = wrapper.DaysIsSelected,

            };
        }
        public static DiagramData InitializeData(ScottPlotControlViewModelBase wrapper)
        {
            var signalVisuls = new Dictionary<String, (Color Color, bool IsVisible,bool ShowLinearRegressionLine)>();
            var data = new DiagramData
            {
                IsSynchedX = wrapper.IsSynchedX,
                IsSynchedY = wrapper.IsSynchedY,
                DataKonfigs = wrapper.DataKonfigs,
                FormulaInstances = wrapper.FormulaInstances,
                CsvImportData = wrapper.CsvData,
            };

            // For each signal visual, the first signal plot with a matching Bez supplies the
            // visibility and regression flags, and the colour always comes from the visual.
            // Example: a visual "A" with no plot named "A" is stored as (its colour, true, false).
            foreach (var signalVisual in wrapper.SignalVisuals)
            {
                bool isVisible = true;
                bool showLinearRegressionLine = false;
                foreach (var signalPlot in wrapper.SignalPlots)
                {
                    if (signalVisual.Key == signalPlot.Bez)
                    {
                        isVisible = signalPlot.Plottable.IsVisible;
                        showLinearRegressionLine = signalPlot.ShowLinearRegressionLine;
                        // The break stops the search, so a later plot with the same Bez is
                        // ignored.
                        break;
                    }
                }

                data.SignalVisuals.Add(signalVisual.Key, (signalVisual.Value.Color, isVisible, showLinearRegressionLine));
            }
            data.XAxisData = wrapper.XAxisData;
            data.Title = wrapper.Title;
            data.Height = wrapper.Height;
            data.IsLineChart = wrapper.IsLineChart;
            data.IsBarChart = wrapper.IsBarChart;
            data.IsStackedLineChart = wrapper.IsStackedLineChart;
            data.IsScatterChart = wrapper.IsScatterChart;
            data.IsHighPerformanceStacked = wrapper.IsHighPerformanceStacked;
            // Both ends of the date range are rebuilt from their absolute and relative parts,
            // which replaces the default strings.
            data.FromDateString = DateHandler.GenerateDateString(wrapper.DateFrom.IsAbsolute, wrapper.DateFrom.RelativeDate, wrapper.DateFrom.RelativeDateOffset, wrapper.DateFrom.AbsoluteDateTime);
            data.ToDateString = DateHandler.GenerateDateString(wrapper.DateTo.IsAbsolute, wrapper.DateTo.RelativeDate, wrapper.DateTo.RelativeDateOffset, wrapper.DateTo.AbsoluteDateTime);

            // Only the Y value of each line is kept.
            foreach (var line in wrapper.Lines)
            {
                data.LineYValues.Add(line.Y);
            }

            return data;
        }

        /// <summary>
        /// ObservableProperty generates a public property from each field, which raises change
        /// notifications when it is set.
        /// </summary>
        [ObservableProperty]
        private string _Title = "";
        
        [ObservableProperty]
        private double _Height = 400;

        /// <summary>
        /// This stays null unless the dashboard overload fills it.
        /// </summary>
        [ObservableProperty]
        private List<BaseDashboardElementData> _DashboardElements = null;

        /// <summary>
        /// This stays null unless the meter overload fills it.
        /// </summary>
        [ObservableProperty]
        private List<MeterBasis> _MeterElements = null;

        [ObservableProperty]
        private AggregationLevel _SelectedAggregationLevel = AggregationLevel.None;

        /// <summary>
        /// "All time" is selected by default and the other period flags start as false.
        /// </summary>
        [ObservableProperty]
        private Boolean _AllTimeIsSelected = true;

        [ObservableProperty]
        private Boolean _YearsIsSelected = false;

        [ObservableProperty]
        private Boolean _MonthsIsSelected = false;

        [ObservableProperty]
        private Boolean _DaysIsSelected = false;

        [ObservableProperty]
        private Boolean _IsSynchedX = false;

        [ObservableProperty]
        private Boolean _IsSynchedY = false;

        /// <summary>
        /// These collections start empty rather than null, unlike the dashboard and meter lists.
        /// </summary>
        [ObservableProperty]
        private System.Collections.ObjectModel.ObservableCollection<clsDataKonfig> _DataKonfigs = new System.Collections.ObjectModel.ObservableCollection<clsDataKonfig>();

        [ObservableProperty]
        private System.Collections.ObjectModel.ObservableCollection<FormulaInstance> _FormulaInstances = new System.Collections.ObjectModel.ObservableCollection<FormulaInstance>();

        [ObservableProperty]
        private System.Collections.ObjectModel.ObservableCollection<CsvImportData> _CsvImportData = new System.Collections.ObjectModel.ObservableCollection<CsvImportData>();


           [ObservableProperty]
        private DataContainer _XAxisData = null;

      
        /// <summary>
        /// The key is the signal name, and the value holds its colour, whether it is visible and
        /// whether it shows a linear regression line.
        /// </summary>
        [ObservableProperty]
        private Dictionary<String, (Color Color, bool IsVisible,bool ShowLinearRegressionLine)> _SignalVisuals = new Dictionary<string, (Color Color, bool IsVisible,bool ShowLinearRegressionLine)>();



        /// <summary>
        /// This default applies only when the ScottPlot overload has not set the date strings.
        /// </summary>
        [ObservableProperty]
        private string _FromDateString = "Now|-2|Days";

        [ObservableProperty]
        private string _ToDateString = "Now";

        [ObservableProperty]
        private List<double> _LineYValues = new List<double> { };

        /// <summary>
        /// A new instance is a line chart with high-performance stacking turned on.
        /// </summary>
        [ObservableProperty]
        private bool _IsLineChart = true;

        [ObservableProperty]
        private bool _IsBarChart = false;

        [ObservableProperty]
        private bool _IsStackedLineChart = false;

        [ObservableProperty]
        private bool _IsScatterChart = false;

        [ObservableProperty]
        private bool _IsHighPerformanceStacked = true;

       

     

       

    }
}
