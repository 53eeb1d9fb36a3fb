/*
 * Holds the observable state of the abstract plot view model. Through the CommunityToolkit
 * ObservableProperty generator, each private field becomes a public property named without the
 * leading underscore, and setting it raises change notifications. The fields cover display and
 * drag flags, position flags, chart-type switches, optional fixed Y bounds, formula text, custom X
 * data, and collections of formulas, data configurations, CSV imports and plot containers, all of
 * which start empty rather than null.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using ScottPlot;
using ScottPlot.Plottables;
using System.Collections.Generic;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels.UserControls;
using SiMon_Classes;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Util;
using System.Text.Json;
using ScottPlot.PlotStyles;
using static SiMon_Classes.claSignalwerte;
using static IxvaNor.Library.ViewModels.Base.ScottPlotControlViewModelBase;

namespace IxvaNor.Library.ViewModels.Base
{
    public abstract partial class ScottPlotControlViewModelBase : ViewModelBase, IAnalysationViewModel
    {
        /// <summary>
        /// Like every field here, the generator turns this into a public LanguageProvider property
        /// that raises PropertyChanged when its value changes; NotNull tells nullable analysis to
        /// treat the value as non-null.
        /// </summary>
        [ObservableProperty]
        [NotNull]
        private ILanguageProvider _LanguageProvider;

        [ObservableProperty]
        private bool _DraggingActive;

        [ObservableProperty]
        private bool _IsNotLast;

        [ObservableProperty]
        private bool _IsNotFirst;

        [ObservableProperty]
        private bool _ShowInPopOut; // Flag to open popout

        [ObservableProperty]
        private double _Height;

        [ObservableProperty]
        [NotNull]
        private string _Title;

        [ObservableProperty]
        private bool _IsSynchedX;

        [ObservableProperty]
        private bool _IsSynchedY;

        [ObservableProperty]
        private bool _FirstSetContentDone = false;

        [ObservableProperty]
        private bool _PopUpIsOpen;

        [ObservableProperty]
        private bool _IsMouseInsideDKsTab;

        [ObservableProperty]
        private INotificationManagerService _NotificationService;

        [ObservableProperty]
        private bool _IsFrameless;

        /// <summary>
        /// Both bounds are nullable, so null means no fixed value has been set; the two are
        /// independent, and nothing in this part checks that StaticYMin is below StaticYMax.
        /// </summary>
        [ObservableProperty]
        private double? _StaticYMin;

        [ObservableProperty]
        private double? _StaticYMax;

        [ObservableProperty]
        private bool _InitDone;

        /// <summary>
        /// The four chart-type flags and IsHighPerformanceStacked are separate bools, and nothing
        /// in this part keeps them mutually exclusive.
        /// </summary>
        [ObservableProperty]
        private bool _IsLineChart;

        [ObservableProperty]
        private bool _IsBarChart;

        [ObservableProperty]
        private bool _IsStackedLineChart;

        [ObservableProperty]
        private bool _IsScatterChart;

        [ObservableProperty]
        private bool _IsHighPerformanceStacked;

        [ObservableProperty]
        [NotNull]
        private string _FormulaContent;

        [ObservableProperty]
        private DataContainer _XAxisData;

        [ObservableProperty]
        private bool _HasCustomXData;

        /// <summary>
        /// Each collection starts as an empty instance from a collection expression, so bound views
        /// see an empty list rather than null; adding items raises CollectionChanged, while
        /// replacing the whole collection raises PropertyChanged.
        /// </summary>
        [ObservableProperty]
        [NotNull]
        private ObservableCollection<FormulaInstance> _FormulaInstances = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<clsDataKonfig> _DataKonfigs = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<CsvImportData> _CsvData = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<clsDataKonfig> _NoValuesDKs = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<SignalPlotContainer> _SignalPlots = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<StackedLinePlotContainer> _StackedLinePlots = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<BarPlotContainer> _BarPlots = [];

        [ObservableProperty]
        [NotNull]
        private ObservableCollection<ScatterPlotContainer> _ScatterPlots = [];

        /// <summary>
        /// A plain List rather than an ObservableCollection, so adding or removing lines raises no
        /// notification; only assigning a new list does.
        /// </summary>
        [ObservableProperty]
        [NotNull]
        private List<HorizontalLine> _Lines = [];
    } // end public abstract class ScottPlotControlViewModelBase : ViewModelBase
} // end namespace IxvaNor.Library.ViewModels.Base
