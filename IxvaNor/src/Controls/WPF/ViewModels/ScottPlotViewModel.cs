/*
 * Runs the main analysis workspace: an ordered list of plot, dashboard and meter-analysis view
 * models that belong to the selected configuration, plus the panels, dialogs, settings and feature
 * tour around that list. Elements arrive through the InitDiagram, InitDashboard and
 * InitMeterAnalasys overloads. These call private Add methods that attach event handlers, and the
 * Remove methods detach the same handlers. Every element refresh, and some list edits, write a
 * JSON snapshot and a copy of the element list back into the selected ConfigurationContainer.
 * Selecting a configuration either reuses that stored list or rebuilds the elements from its JSON.
 * Axis changes, mouse moves, pop-outs and a global time span spread from one plot to the others,
 * and configurations are saved either to a local file or, compressed, to a per-user string data
 * configuration through the cache's websocket sender.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Data;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.Services;
using System.IO;
using System.Windows.Forms;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.ViewModels;
using SiMon_Classes;
using IxvaNor.Library.Interfaces;
using System.Globalization;
using ScottPlot.Plottables;
using ScottPlot;
using static SiMon_Classes.clsUser;
using IxvaNor.Library.Events;
using System;
using SiMon_Common.Messages;
using System.Text.Json;
using IxvaNor.Library;
using SiMon_Common.Services.Notifications;
using SiMon_Common.ReturnValues;
using ThinkSharp.FeatureTouring.Models;
using ThinkSharp.FeatureTouring.Navigation;
using IxvaNor.Library.ViewModels.Base;
using SiMon_Common.Interfaces.Services;

namespace IxvaNor.Controls.WPF.ViewModels
{
    public partial class ScottPlotViewModel : ScottPlotViewModelBase
    {
        #region Fields

        private readonly ISimonDialogService _DialogService;

        private readonly ILogger _Logger;
        private readonly IMessenger _Messenger;
        /// <summary>
        /// Supplies the data configurations (NewDKCacheDictionary), the cached users and the
        /// websocket sender that is passed to every element view model created here.
        /// </summary>
        private readonly Cache _Cache;
        private readonly ILocalStorageService _LocalStorageService;
        /// <summary>
        /// Passed to every dashboard created here, and to DiagramData.InitializeData whenever the
        /// workspace is serialised.
        /// </summary>
        private readonly IDashboardElementFactory _DashboardElementFactory;

        #endregion

        #region Properties

        /// <summary>
        /// Signature of the SettingsOpen event, which carries the new state each time
        /// SettingsFlyoutOpen changes.
        /// </summary>
        public delegate void SettingsOpenChanged(object sender, BooleanChangedEventArgs e);

        /// <summary>
        /// Each [ObservableProperty] field gets a generated public property named without the
        /// underscore. Its setter raises change notification and calls the matching On...Changed
        /// partial method, if one is defined further down.
        /// </summary>
        [ObservableProperty]
        private FormulaProvider _FormulaProvider;
        [ObservableProperty]
        private clsUserProfile _UserProfile = null;
        /// <summary>
        /// Setting this loads the configuration's elements into AnalysationElements through
        /// OnConfigurationSelectedChanged; setting it to null clears the workspace.
        /// </summary>
        [ObservableProperty]
        private ConfigurationContainer _ConfigurationSelected = null;
        [ObservableProperty]
        private ObservableCollection<ConfigurationContainer> _Configurations = null;
        /// <summary>
        /// Positions in this list drive the IsNotFirst and IsNotLast flags and decide which plot
        /// shows the bottom axis. Replacing the whole list recomputes PlotsListHasContent through
        /// OnAnalysationElementsChanged.
        /// </summary>
        [ObservableProperty]
        private BindingList<IAnalysationViewModel> _AnalysationElements;

        [ObservableProperty]
        private ILanguageProvider _LanguageProvider;
        [ObservableProperty]
        private INotificationManagerService _NotificationService;

        /// <summary>
        /// Together with the formula, CSV import and title below, this is the selection that
        /// AddPlot turns into a new diagram. The pop-out handlers fill it, and AddPlot clears it
        /// afterwards.
        /// </summary>
        [ObservableProperty]
        private clsDataKonfig _CurrentSelectedDataKonfig;
        [ObservableProperty]
        private FormulaInstance _CurrentSelectedFormula = null;
        [ObservableProperty]
        private CsvImportData _CurrentSelectedCsvImport = null;

        [ObservableProperty]
        private string _CurrentSelectedTitle = "";

        [ObservableProperty]
        private string _AssemblyVersion = "";

        /// <summary>
        /// Starts from AppSettings when the object is built. It gates only information and success
        /// notifications; errors are always shown.
        /// </summary>
        [ObservableProperty]
        private bool _ShowInfoNotifications = AppSettings.ShowInfoNotifications;

        /// <summary>
        /// Taken from the admin flag in AppSettings when the object is built.
        /// </summary>
        [ObservableProperty]
        private bool _AllowGhostWriting = AppSettings.IsAdminUser;
        [ObservableProperty]
        private bool _GhostWritingDialogOpen = false;
        [ObservableProperty]
        private ObservableCollection<clsUser> _SelectableUsers = new();
        /// <summary>
        /// When non-null, global saves are written to this user's configuration data configuration
        /// instead of the one for the profile's login name.
        /// </summary>
        [ObservableProperty]
        private string _GhostWritingUserName = null;
        /// <summary>
        /// When set, choosing a user in the ghost-writing dialog copies this configuration into
        /// that user's global configuration instead of switching to that user.
        /// </summary>
        [ObservableProperty]
        private ConfigurationContainer _ConfigToMoveToUser = null;

        [ObservableProperty]
        private string _FormulaContent = "";
        [ObservableProperty]
        private FormulaTemplate _TemplateToEdit = null;
        /// <summary>
        /// The plot whose pop-out was pressed last. AddPlot copies its DateFrom and DateTo into the
        /// new diagram, and ResetAllSelectionProperties clears it.
        /// </summary>
        [ObservableProperty]
        private ScottPlotControlViewModel _PopOutSender;

        /// <summary>
        /// The height available to the element list, read by FitAllPlots. The initial 10000 applies
        /// until something assigns a value.
        /// </summary>
        [ObservableProperty]
        private double _GridHeightGet = 10000;
        [ObservableProperty]
        private double _HighlightBorderOpacity = 0.6;
        [ObservableProperty]
        private double _CanvasLeft = 0;
        [ObservableProperty]
        private double _CanvasTop = 0;
        [ObservableProperty]
        private string _DraggedItemText = "";

        [ObservableProperty]
        private bool _DraggingActive = false;
        [ObservableProperty]
        private bool _PlotsListHasContent = false;
        /// <summary>
        /// Each change raises the SettingsOpen event with the new value.
        /// </summary>
        [ObservableProperty]
        private bool _SettingsFlyoutOpen = false;
        /// <summary>
        /// Closing the pop-up sets ShowInPopOut back to true on every plot.
        /// </summary>
        [ObservableProperty]
        private bool _PopUpIsOpen = false;
        [ObservableProperty]
        private bool _GlobalTimespanPickerVisible = false;
        [ObservableProperty]
        private bool _FormulaEditControlVisible = false;
        [ObservableProperty]
        private bool _DataKonfigsViewVisible = false;

        [ObservableProperty]
        private TimeSpanPickerViewModel _TimeSpanPicker;
        [ObservableProperty]
        private FormulaEditViewModel _FormulaEditControl;

        [ObservableProperty]
        private ICollectionView _DataKonfigsView;
        /// <summary>
        /// Text matched against a DK's sName or bez. Changing it re-runs the collection view
        /// filter.
        /// </summary>
        [ObservableProperty]
        private string _DataKonfigsViewFilter = "";

        /// <summary>
        /// While true, the DK list only shows data configurations for which IsWriteHistory returns
        /// true.
        /// </summary>
        [ObservableProperty]
        private bool _OnlyHistoryValues = true;
        /// <summary>
        /// Meter mode for the DK list: only DKs whose name is part of a recorded ems meter DK name
        /// are shown.
        /// </summary>
        [ObservableProperty]
        private bool _AddDKsForMeterAnalysation = false;

        /// <summary>
        /// Replaced at the start of each global save. Its Cancel is handed to the busy message, and
        /// its token to the create request.
        /// </summary>
        private CancellationTokenSource _TokenSource = new();

        private readonly List<clsDataKonfig> _EmsMeterDKs = new();

        /// <summary>
        /// Computed once in the constructor. ToggleDKPanelVis allows meter mode only when this is
        /// true.
        /// </summary>
        private bool _EmsMeterCalculationDksExist = false;
        /// <summary>
        /// False while an Init method runs. ShowGenericInformation and ShowGenericSuccess stay
        /// silent during that time, so restoring many elements does not produce one notification
        /// per element.
        /// </summary>
        private bool _InitDone = true;

        /// <summary>
        /// Its steps are rebuilt by InitNavigation each time the tour starts.
        /// </summary>
        private readonly ThinkSharp.FeatureTouring.Models.Tour _FeatureTour = new();
        /// <summary>
        /// The step ids used with this navigator must match the ids of the steps built in
        /// InitNavigation.
        /// </summary>
        public readonly IFeatureTourNavigator TourNavigator = FeatureTour.GetNavigator();

        #endregion

        #region Constructors



        /// <summary>
        /// The order of steps matters. The cache is scanned before the meter flag is computed, and
        /// the collection view exists before its filter is attached. The messenger registrations
        /// use this instance as recipient, so the handlers below run for each OpenDkPanel,
        /// DragStarted and DragFinished message sent on this messenger.
        /// </summary>
        public ScottPlotViewModel(Cache cache, ISimonDialogService dialogService, IMessenger messenger, ILogger logger, ILocalStorageService localStorageService, ILanguageProvider languageProvider, INotificationManagerService notificationService, IDashboardElementFactory dashboardElementFactory)
        {
            // Uses the version of the executing assembly, or an empty string when that assembly
            // has no version.
            AssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString() ?? "";

            _Logger = logger;
            _Cache = cache;
            // Each cached DK goes through CheckForAutoGeneration only for its side effect of
            // recording ems meter DKs; the returned boolean is discarded here.
            foreach (var dk in _Cache.NewDKCacheDictionary)
                CheckForAutoGeneration(dk.Value);
            // Each recorded ems meter DK is also in this dictionary, and a name always contains
            // itself. So this is true exactly when at least one ems meter DK was recorded.
            _EmsMeterCalculationDksExist = _Cache.NewDKCacheDictionary.Any(x => HasAutoGeneratedMeterDKs(x.Value));

            _DialogService = dialogService;
            _LocalStorageService = localStorageService;
            _DashboardElementFactory = dashboardElementFactory;
            _Messenger = messenger;

            _Messenger.Register<OpenDkPanelMessage>(this, HandleOpenDkPanelMessage);

            _Messenger.Register<DragStartedMessage>(this, HandleDragStartedMessage);
            _Messenger.Register<DragFinishedMessage>(this, HandleDragFinishedMessage);

            LanguageProvider = languageProvider;
            FormulaProvider = FormulaProvider.GetInstance(localStorageService);
            NotificationService = notificationService;

            TimeSpanPicker = new TimeSpanPickerViewModel(languageProvider);

            // Passing the backing field by ref writes it directly, so no property-change
            // notification is raised for DataKonfigsView here. The field stays null when the
            // cache's value collection is null.
            DKCacheDicToCollectionView(cache, ref _DataKonfigsView);
            if (_DataKonfigsView != null)
            {
                _DataKonfigsView.Filter = x =>
                {
                    if (x is not clsDataKonfig dk)
                        return false;
                    if (OnlyHistoryValues && !dk.IsWriteHistory())
                        return false;
                    if (CheckForAutoGeneration(dk))
                        return false;
                    if (AddDKsForMeterAnalysation && !HasAutoGeneratedMeterDKs(dk))
                        return false;
                    return dk.sName.Contains(DataKonfigsViewFilter, StringComparison.InvariantCultureIgnoreCase) || dk.bez.Contains(DataKonfigsViewFilter, StringComparison.InvariantCultureIgnoreCase);
                };
            }

            // When a formula is confirmed in this editor, a new diagram holding that formula is
            // created; cancelling only hides the editor.
            FormulaEditControl = new FormulaEditViewModel(cache, cache.WebsocketSender, messenger, localStorageService, languageProvider, notificationService);
            FormulaEditControl.InputCancelled += FormulaEditControl_InputCancelled;
            FormulaEditControl.InputConfirmed += FormulaEditControl_InputConfirmed;

            AnalysationElements = new BindingList<IAnalysationViewModel>();
            AnalysationElements.RaiseListChangedEvents = true;
        }

        #endregion

        #region Methods

        #region Adding/Removing DiagramList

        /// <summary>
        /// Adds the plot, then recomputes the first/last flags and the has-content flag. It awaits
        /// the plot's first content load before attaching handlers, so events raised during that
        /// load reach neither OnRefreshed nor the axis sync. RemoveScottPlotControl must detach
        /// every handler attached here.
        /// </summary>
        private async Task AddScottPlotControl(ScottPlotControlViewModel plot)
        {
            AnalysationElements.Add(plot);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();
            await SetDiagrammContent(plot);

            plot.Refreshed += OnRefreshed;
            plot.CustomMouseMove += OnMouseMoved;
            plot.PopOutPressedDK += OnPopOutPressed;
            plot.PopOutPressedFormula += OnPopOutPressed;
            plot.PopOutPressedCsvData += OnPopOutPressed;

            // The axis handler is attached to the render manager of this plot's ScottPlot control.
            // OnAxesChanged receives that Plot as sender and finds the matching view model by
            // comparing Plot instances.
            plot.PlotControl.Plot.RenderManager.AxisLimitsChanged += OnAxesChanged;

            plot.RefreshPlot(true);

            ShowGenericSuccess("Diagram added", "Diagramm hinzugefügt");
        }

        /// <summary>
        /// Dashboards get only the Refreshed handler, because axis sync, markers and pop-outs apply
        /// to plots only. The same holds for meter analyses below.
        /// </summary>
        private void AddDashboardControl(DashControlViewModel dash)
        {
            AnalysationElements.Add(dash);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();
            dash.Refreshed += OnRefreshed;
            ShowGenericSuccess("Dashboard added", "Dashboard hinzugefügt");
        }

        private void AddMeterAnalasysControl(MeterAnalasysControlViewModel meter)
        {
            AnalysationElements.Add(meter);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();
            meter.Refreshed += OnRefreshed;
            ShowGenericSuccess("Meter analasys added", "Zähleranalyse hinzugefügt");
        }

        /// <summary>
        /// Mirrors AddScottPlotControl handler by handler. Without this, a removed plot would keep
        /// calling into this view model.
        /// </summary>
        private void RemoveScottPlotControl(ScottPlotControlViewModel plot)
        {
            AnalysationElements.Remove(plot);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();

            plot.Refreshed -= OnRefreshed;
            plot.CustomMouseMove -= OnMouseMoved;
            plot.PopOutPressedDK -= OnPopOutPressed;
            plot.PopOutPressedFormula -= OnPopOutPressed;
            plot.PopOutPressedCsvData -= OnPopOutPressed;

            plot.PlotControl.Plot.RenderManager.AxisLimitsChanged -= OnAxesChanged;

            ShowGenericInformation("Diagram removed", "Diagramm entfernt");
        }

        private void RemoveDashboardControl(DashControlViewModel dash)
        {
            AnalysationElements.Remove(dash);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();
            dash.Refreshed -= OnRefreshed;
            ShowGenericInformation("Dashboard removed", "Dashboard entfernt");
        }

        private void RemoveMeterAnalasysControl(MeterAnalasysControlViewModel meterAnalasys)
        {
            AnalysationElements.Remove(meterAnalasys);

            AnalysationElementsLastOrFirst();

            SetPlotsListHasContent();
            meterAnalasys.Refreshed -= OnRefreshed;
            ShowGenericInformation("Dashboard removed", "Dashboard entfernt");
        }

        #endregion

        /// <summary>
        /// Used for containers built elsewhere, such as those restored from stored data. The
        /// container gets a fresh WpfPlot with title and style, plus empty signal, bar,
        /// stacked-line and scatter collections, so any plot control or plottables it carried
        /// before are replaced.
        /// </summary>
        public async Task<ScottPlotControlViewModel> InitDiagram(ScottPlotControlViewModel plotContainer)
        {
            _InitDone = false;

            var newPlot = new ScottPlot.WPF.WpfPlot();
            newPlot.Plot.Title(plotContainer.Title);
            // All InitDiagram overloads pass the same style arguments, so every diagram gets the
            // same look.
            SetPlotControlStyle(newPlot, "#131519", "#262626", "#95b8bf", false);

            plotContainer.InitDone = false;
            plotContainer.PlotControl = newPlot;
            
            plotContainer.SignalPlots = new ObservableCollection<SignalPlotContainer>();
            plotContainer.BarPlots = new ObservableCollection<BarPlotContainer>();
            plotContainer.StackedLinePlots = new ObservableCollection<StackedLinePlotContainer>();
            plotContainer.ScatterPlots = new ObservableCollection<ScatterPlotContainer>();

            await AddScottPlotControl(plotContainer);

            _InitDone = true;

            return plotContainer;
        }

        /// <summary>
        /// Builds a new plot view model over a fresh DiagramData from the given lists; a null or
        /// empty formula list becomes an empty list. The lists are copied into new
        /// ObservableCollections, so later changes to the caller's lists do not reach the diagram.
        /// </summary>
        public async Task<ScottPlotControlViewModel> InitDiagram(string title, List<clsDataKonfig> dks, List<FormulaInstance> formulas, List<CsvImportData> csvImportDatas)
        {
            _InitDone = false;

            var newPlot = new ScottPlot.WPF.WpfPlot();
            if (formulas.IsNullOrEmpty())
                formulas = new List<FormulaInstance>();
            
            var diagramData = new DiagramData();

            var plotContainer = new ScottPlotControlViewModel(_Cache, _Cache.WebsocketSender, _Messenger, LanguageProvider, NotificationService, _LocalStorageService, diagramData)
            {
                InitDone = false,

                Title = title.ToString(),

                PlotControl = newPlot,

                DataKonfigs = new ObservableCollection<clsDataKonfig>(dks),

                FormulaInstances = new ObservableCollection<FormulaInstance>(formulas),

                CsvData = new ObservableCollection<CsvImportData>(csvImportDatas),
            };

            newPlot.Plot.Title(plotContainer.Title);
            SetPlotControlStyle(newPlot, "#131519", "#262626", "#95b8bf", false);

            await AddScottPlotControl(plotContainer);

            _InitDone = true;

            return plotContainer;
        }

        /// <summary>
        /// Same as the previous overload, but it also sets DateFrom and DateTo. AddPlot uses it to
        /// give a popped-out series the time range of the plot it came from.
        /// </summary>
        public async Task<ScottPlotControlViewModel> InitDiagram(string title, List<clsDataKonfig> dks, List<FormulaInstance> formulas, List<CsvImportData> csvImportDatas, DiagramDateWrapper fromDate, DiagramDateWrapper toDate)
        {
            _InitDone = false;

            var newPlot = new ScottPlot.WPF.WpfPlot();
            if (formulas.IsNullOrEmpty())
                formulas = new List<FormulaInstance>();

            
            var diagramData = new DiagramData();

            var plotContainer = new ScottPlotControlViewModel(_Cache, _Cache.WebsocketSender, _Messenger, LanguageProvider, NotificationService, _LocalStorageService, diagramData)
            {
                InitDone = false,

                Title = title.ToString(),

                PlotControl = newPlot,

                DateFrom = fromDate,
                DateTo = toDate,

                FormulaInstances = new ObservableCollection<FormulaInstance>(formulas),

                DataKonfigs = new ObservableCollection<clsDataKonfig>(dks),
                
                CsvData = new ObservableCollection<CsvImportData>(csvImportDatas),
            };

            newPlot.Plot.Title(plotContainer.Title);
            SetPlotControlStyle(newPlot, "#131519", "#262626", "#95b8bf", false);

            await AddScottPlotControl(plotContainer);

            _InitDone = true;

            return plotContainer;
        }

        /// <summary>
        /// Adds an already built dashboard, such as one restored by ReadDiagramsFromDiagramData.
        /// Because _InitDone is false during the add, the "added" notification is suppressed.
        /// </summary>
        public DashControlViewModel InitDashboard(DashControlViewModel dashContainer)
        {
            _InitDone = false;

            AddDashboardControl(dashContainer);

            _InitDone = true;

            return dashContainer;
        }

        /// <summary>
        /// Creates an empty dashboard with the given title and the same services as restored
        /// dashboards, then adds it with notifications suppressed.
        /// </summary>
        public DashControlViewModel InitDashboard(string title)
        {
            _InitDone = false;

            var newDash = new DashControlViewModel(_Messenger, LanguageProvider, NotificationService, _Cache, _Cache.WebsocketSender, _DashboardElementFactory, false)
            {
                Title = title
            };

            AddDashboardControl(newDash);

            _InitDone = true;
            return newDash;
        }
      
        /// <summary>
        /// Unlike InitDiagram, this keeps the container's own plot control and only applies the
        /// meter style to it before adding.
        /// </summary>
        public MeterAnalasysControlViewModel InitMeterAnalasys(MeterAnalasysControlViewModel meterContainer)
        {
            _InitDone = false;

            SetMeterAnalasysPlotStyle(meterContainer.PlotControl);
            AddMeterAnalasysControl(meterContainer);

            _InitDone = true;
            return meterContainer;
        }

        public MeterAnalasysControlViewModel InitMeterAnalasys(string title)
        {
            _InitDone = false;

            var newMeter = new MeterAnalasysControlViewModel(_Messenger, _Cache, _Cache.WebsocketSender, LanguageProvider, NotificationService, _LocalStorageService, false)
            {
                Title = title
            };

            SetMeterAnalasysPlotStyle(newMeter.PlotControl);
            AddMeterAnalasysControl(newMeter);

            _InitDone = true;
            return newMeter;
        }

        /// <summary>
        /// Only sends the close request on the messenger; this view model does not change any of
        /// its own state when logging out.
        /// </summary>
        public void SendLogoutMessage()
        {
            var closeMessage = new CloseControlRequestMessage("01", "Logout Button was pressed");
            _Messenger.Send(closeMessage);
        }

        /// <summary>
        /// Serialises every element through DiagramData.InitializeData, skipping null results. It
        /// stores both the JSON and a new list of the same element instances in the selected
        /// configuration. The stored list lets OnConfigurationSelectedChanged reuse live view
        /// models when switching back; the JSON is what gets written to a file or saved globally.
        /// Without a selected configuration it reports an error and stores nothing. Exceptions are
        /// logged and reported, not rethrown.
        /// </summary>
        public void SaveConfigurationToContainer()
        {
            try
            {
                var configContentData = new List<DiagramData>();
                foreach (IAnalysationViewModel element in AnalysationElements)
                {
                    var data = DiagramData.InitializeData(element, _DashboardElementFactory);
                    if (data is null)
                        continue;
                    configContentData.Add(data);
                }

                var json = FileHandler.SaveToJson(configContentData);
                
                if (ConfigurationSelected == null)
                {
                    ShowGenericError("Select config to save", "Konfiguration auswählen zum speichern");
                    return;
                }

                ConfigurationSelected.Json = json;

                // The old stored list is emptied and then replaced by a separate copy, so later
                // edits to AnalysationElements do not change it until the next save.
                if (ConfigurationSelected.AnalysationElements != null)
                    ConfigurationSelected.AnalysationElements.Clear();

                ConfigurationSelected.AnalysationElements = new BindingList<IAnalysationViewModel>(AnalysationElements.ToList());
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex);
                ShowGenericError("Saving config failed", "Konfiguration speichern fehlgeschlagen");
            }
        }
        
        /// <summary>
        /// Chooses the store method by the runtime type of value: bool, int and string each go to
        /// their matching method, and any other type or null is ignored. Example: SwapLanguage
        /// passes the language enum cast to int, so it lands in StoreIntSetting.
        /// </summary>
        public void SettingPropertyChanged(string ID, object value)
        {
            switch (value)
            {
                case bool:
                    _LocalStorageService?.StoreBoolSetting(ID, (bool)value);
                    break;
                case int:
                    _LocalStorageService?.StoreIntSetting(ID, (int)value);
                    break;
                case string:
                    _LocalStorageService?.StoreStringSetting(ID, (string)value);
                    break;
            }
        }

        /// <summary>
        /// Clears everything AddPlot and DeletePlot read, including PopOutSender, so a later
        /// AddPlot no longer copies a date range from an old pop-out.
        /// </summary>
        private void ResetAllSelectionProperties()
        {
            PopOutSender = null;
            CurrentSelectedFormula = null;
            CurrentSelectedTitle = "";
            CurrentSelectedDataKonfig = null;
            CurrentSelectedCsvImport = null;
        }

        /// <summary>
        /// Builds a snapshot: DKs with text value types and system DKs are dropped, and the rest
        /// are sorted by sName. The view wraps this list, so DKs added to the cache later do not
        /// appear in it.
        /// </summary>
        private static void DKCacheDicToCollectionView(Cache cache, ref ICollectionView collectionView)
        {
            if (cache.NewDKCacheDictionary.Values == null)
                return;
            var list = new List<clsDataKonfig>();

            foreach (clsDataKonfig item in cache.NewDKCacheDictionary.Values)
            {
                switch (item.valuetyp)
                {
                    // DKs holding text (string, XAML or date) have no values to plot and are left
                    // out of the selectable list. Everything else is added.
                    case clsDataKonfig.DataKonfigTyp._String:
                    case clsDataKonfig.DataKonfigTyp._XAML:
                    case clsDataKonfig.DataKonfigTyp._DateTime:
                        break;
                    default:
                        list.Add(item);
                        break;
                }
            }

            list.RemoveAll(x => x.IsSystemDK());
            list = list.OrderBy(x => x.sName).ToList();

            collectionView = CollectionViewSource.GetDefaultView(list);
        }

        /// <summary>
        /// Runs the container's first regeneration only once. FirstSetContentDone is set only after
        /// the await completes, so if the regeneration throws, the flag stays false and a later
        /// call tries again.
        /// </summary>
        public static async Task SetDiagrammContent(ScottPlotControlViewModel plotContainer)
        {
            if (plotContainer.FirstSetContentDone)
                return;
            await plotContainer.RegeneratingCommand.ExecuteAsync(false);
            plotContainer.FirstSetContentDone = true;
        }

        #endregion

        #region Events

        /// <summary>
        /// Raised from OnSettingsFlyoutOpenChanged with the new open state.
        /// </summary>
        public event SettingsOpenChanged SettingsOpen;

        protected void SettingsOpenEvent(bool newValue)
        {
            SettingsOpen?.Invoke(this, new BooleanChangedEventArgs(newValue));
        }

        #endregion

        #region Commands

        /// <summary>
        /// Creates a diagram from the current selection, first creating a configuration if none is
        /// selected. If the name dialog is cancelled it returns null, which
        /// FormulaEditControl_InputConfirmed checks for. With fromButton true the diagram starts
        /// empty whatever is selected. Otherwise it receives the selected DK, formula and CSV
        /// import, plus the pop-out sender's date range when there is one. The selection fields are
        /// cleared afterwards, but PopOutSender is kept.
        /// </summary>
        [RelayCommand]
        private async Task<ScottPlotControlViewModel> AddPlot(bool fromButton = false)
        {
            // Advances the tour only if it is currently at Step02, whose doable action calls this
            // command with true.
            TourNavigator.IfCurrentStepEquals("Step02").GoNext();
            if (ConfigurationSelected == null)
                await AddConfiguration();
            if (ConfigurationSelected == null)
                return null;

            var title = CurrentSelectedTitle;
            var vm = PopOutSender;
            var dks = new List<clsDataKonfig>();
            var formulas = new List<FormulaInstance>();
            var csvData = new List<CsvImportData>();

            if (CurrentSelectedDataKonfig != null)
                dks.Add(CurrentSelectedDataKonfig);

            if (CurrentSelectedFormula != null)
                formulas.Add(CurrentSelectedFormula);

            if (CurrentSelectedCsvImport != null)
                csvData.Add(CurrentSelectedCsvImport);

            // An empty or blank title is replaced by the current local date and time, formatted by
            // the current culture.
            if (title.IsNullOrWhiteSpace())
                title = DateTime.Now.ToString();

            ScottPlotControlViewModel addedControl;
            if (!fromButton)
            {
                if (vm == null)
                    addedControl = await InitDiagram(title, dks, formulas, csvData);
                else
                    addedControl = await InitDiagram(title, dks, formulas, csvData, vm.DateFrom, vm.DateTo);
            }
            else
                addedControl = await InitDiagram(title, new List<clsDataKonfig>(), new List<FormulaInstance>(), new List<CsvImportData>());

            CurrentSelectedDataKonfig = null;
            CurrentSelectedFormula = null;
            CurrentSelectedCsvImport = null;
            CurrentSelectedTitle = "";

            return addedControl;
        }

        /// <summary>
        /// Uses the same configuration guard as AddPlot; the new dashboard is titled with the
        /// current date and time.
        /// </summary>
        [RelayCommand]
        private async Task AddDashboard()
        {
            if (ConfigurationSelected == null)
                await AddConfiguration();
            if (ConfigurationSelected == null)
                return;

            var title = DateTime.Now.ToString();
            InitDashboard(title);
        }

        /// <summary>
        /// Uses the same guard and the same title rule as AddDashboard, but creates a meter
        /// analysis.
        /// </summary>
        [RelayCommand]
        private async Task AddMeterAnalasys()
        {
            if (ConfigurationSelected == null)
                await AddConfiguration();
            if (ConfigurationSelected == null)
                return;

            var title = DateTime.Now.ToString();
            InitMeterAnalasys(title);
        }

        /// <summary>
        /// Returns while a picker is already showing, so its handlers are never attached twice.
        /// Each opening builds a fresh picker in the current culture, and both handlers detach
        /// themselves whichever way the picker closes.
        /// </summary>
        [RelayCommand]
        private void OpenGlobalTimespanPicker()
        {
            if (GlobalTimespanPickerVisible)
                return;

            TimeSpanPicker = new TimeSpanPickerViewModel(LanguageProvider)
            {
                CultureInfo = CultureInfo.CurrentCulture
            };

            TimeSpanPicker.InputConfirmed += TimeSpanPicker_InputConfirmed;
            TimeSpanPicker.InputCancelled += TimeSpanPicker_InputCancelled;

            GlobalTimespanPickerVisible = true;
        }

        /// <summary>
        /// Toggles the DK panel. Meter mode is turned on only when the request came from an
        /// analysis control and ems meter DKs exist; in every other case it is turned off. Changing
        /// that flag refreshes the DK view through its change hook.
        /// </summary>
        [RelayCommand]
        private void ToggleDKPanelVis(bool fromAnalysationControl)
        {
            DataKonfigsViewVisible = !DataKonfigsViewVisible;
            AddDKsForMeterAnalysation = fromAnalysationControl && _EmsMeterCalculationDksExist;
        }

        [RelayCommand]
        private void ToggleFormulaCreatorVis()
        {
            FormulaEditControlVisible = !FormulaEditControlVisible;
        }

        /// <summary>
        /// Reports success or failure from the boolean returned by the provider's local save.
        /// </summary>
        [RelayCommand]
        private void SaveFormulas()
        {
            if (FormulaProvider.SaveFormulasLocally())
                ShowGenericSuccess("Formulas saved", "Formeln gespeichert");
            else
                ShowGenericError("Saving formulas failed", "Formeln speichern fehlgeschlagen");
        }

        [RelayCommand]
        public void RemoveFormula(FormulaTemplate template)
        {
            FormulaProvider.TryRemoveFormulaByTemplate(template);
        }

        /// <summary>
        /// Puts a template into edit mode by loading its formula text; EditFormula later writes
        /// FormulaContent back to this template.
        /// </summary>
        [RelayCommand]
        public void AddFormulaToEdit(FormulaTemplate template)
        {
            TemplateToEdit = template;
            FormulaContent = template.Formula;
        }

        /// <summary>
        /// Works on the TemplateToEdit stored by AddFormulaToEdit and does nothing without it.
        /// Clearing it afterwards ends edit mode, so calling this again changes nothing.
        /// </summary>
        [RelayCommand]
        public void EditFormula(FormulaTemplate template)
        {
            if (TemplateToEdit == null)
                return;

            FormulaProvider.ChangeFormula(TemplateToEdit, FormulaContent);
            TemplateToEdit = null;
        }

        /// <summary>
        /// Adds a new formula from the current FormulaContent text as it stands.
        /// </summary>
        [RelayCommand]
        public void AddFormula()
        {
            FormulaProvider.AddFormula(FormulaContent);
        }

        [RelayCommand]
        private void LogOutPressed()
        {
            SendLogoutMessage();
        }

        /// <summary>
        /// Fills the dialog with a copy of the cached users and opens it in switch mode, because
        /// ConfigToMoveToUser is cleared. Setting that property afterwards turns the user choice
        /// into a copy-to-user action.
        /// </summary>
        [RelayCommand]
        private void StartGhostWritingSelection()
        {
            SelectableUsers = new ObservableCollection<clsUser>(_Cache.CachedUser);
            GhostWritingDialogOpen = true;

            ConfigToMoveToUser = null;
        }

        [RelayCommand]
        private void CancelGhostWritingSelection()
        {
            SelectableUsers.Clear();
            GhostWritingDialogOpen = false;

            ConfigToMoveToUser = null;
        }

        /// <summary>
        /// Hands this view model, the cache and the profile's login name to
        /// MainViewModel.SetConfig, and clears GhostWritingUserName so global saves use the login
        /// name again. Without a UserProfile, only an error is shown.
        /// </summary>
        [RelayCommand]
        private void StopGhostWriting()
        {
            if (UserProfile == null)
            {
                ShowGenericError("Original user was not set", "Ursprünglicher Benutzer ist nicht richtig gesetzt");
                return;
            }

            MainViewModel.SetConfig(this, _Cache, UserProfile.LoginName);
            GhostWritingUserName = null;

            ConfigToMoveToUser = null;

            GhostWritingDialogOpen = false;
            ShowGenericSuccess("Ghost writing reset to original user", "Ghost writing wurde mit dem ursprünglichen Benutzer zurückgesetzt");
        }

        /// <summary>
        /// Two modes, chosen by ConfigToMoveToUser. When it is null, the workspace is handed over
        /// to the chosen user and later global saves target that user. Otherwise that configuration
        /// is appended to the user's stored global configuration without switching. In both cases
        /// the dialog closes and the move target is cleared.
        /// </summary>
        [RelayCommand]
        private async Task StartGhostWriting(clsUser user)
        {
            if (ConfigToMoveToUser == null)
            {
                GhostWritingUserName = user.Benutzername;
                MainViewModel.SetConfig(this, _Cache, user.Benutzername);
                ShowGenericSuccess($"Set ghost writing to user: {user.Benutzername}", $"Ghost writing für Benutzer: {user.Benutzername}");
            }
            else
            {
                await SaveConfigToUser(user, ConfigToMoveToUser);
            }

            ConfigToMoveToUser = null;
            GhostWritingDialogOpen = false;
        }

        [RelayCommand]
        private void StartFeatureTour()
        {
            InitNavigation();
            StartTour();
        }

        /// <summary>
        /// Rebuilds the steps in the current language on every start, so each ShowNextButton
        /// reflects the state at that moment. Step01 shows Next only if a configuration is
        /// selected, and Step02 only if elements exist. Step ids here must match those checked by
        /// IfCurrentStepEquals in AddPlot, AddConfiguration and OnConfigurationSelectedChanged.
        /// </summary>
        private void InitNavigation()
        {
            _FeatureTour.Name = "Configurations Tour";
            _FeatureTour.ShowNextButtonDefault = true;

            // Only Deutsch selects the German texts; every other language gets English.
            if (AppSettings.Language == AppLanguage.Deutsch)
            {
                _FeatureTour.Steps = [
                    
                new Step("Element00", "Willkommen im ValueViewer\nDies ist eine Tour der basis Funktionalitäten", new ContentViewModel() { Text = "Beim starten nicht mehr anzeigen", CheckBoxChecked = AppSettings.HideFeatureTourOnStartup }, "Step00") { ContentDataTemplateKey = "ContentTemplate01"},
                new Step("Element01", "Konfiguration", "Erstellen Sie eine Konfiguration\nHier können Sie ebenfalls Konfigurationen wechseln, löschen und bearbeiten", "Step01") { ShowNextButton = ConfigurationSelected != null },
                new Step("Element02", "Diagramm", "Fügen Sie beliebig viele Diagramme in die Konfiguration hinzu", "Step02") { ShowNextButton = AnalysationElements.Count != 0},
                new Step("Element005", "Menü öffnen", "Clicken Sie auf das Icon um das Menü und die Einstellungen zu öffnen", "Step005") { ShowNextButton = false },
                    new Step("Element04", "Konfigurationen", "Löschen und Hinzufügen von Konfigurationen", "Step04") { ShowNextButton = false },
                    new Step("Element05", "Datei", "Jegliche Datei-Aktionen\n - Laden einer Konfiguration\n - Speichern einer Konfiguration\n - Speichern aller Konfigurationen auf verbundenen Host\n - Exportieren von Daten in CSV-Dateien", "Step05") { ShowNextButton = false },
                    new Step("Element06", "Diagramme", "Aktionen, welche auf alle aktuell geladenen Diagramme angewandt werden", "Step06") { ShowNextButton = false },

                new Step("Element03", "Neu generieren", "Generiert alle geladenen Diagramme neu", "Step03"),
                new Step("Element07", "Suche Hilfe", "Interagieren Sie mit diesen Informations-Knöpfen um Hilfe zu bekommen", "Step07"),
                ];
            }
            else
            {
                _FeatureTour.Steps = [
                
                new Step("Element00", "Welcome to the ValueViewer\nThis is a tour through the basic features of this app", new ContentViewModel() { Text = "Do not show on start up", CheckBoxChecked = AppSettings.HideFeatureTourOnStartup }, "Step00") { ContentDataTemplateKey = "ContentTemplate01"},
                new Step("Element01", "Configuration", "Create a config\nHere you can change, delete and edit a config", "Step01") { ShowNextButton = ConfigurationSelected != null },
                new Step("Element02", "Diagram", "Add any number of diagrams to your configuration", "Step02") { ShowNextButton = AnalysationElements.Count != 0 },
                new Step("Element005", "Open Menu", "Click here to open the menu and settings", "Step005") { ShowNextButton = false },
                    new Step("Element04", "Configurations", "Delete and add configs", "Step04") { ShowNextButton = false },
                    new Step("Element05", "File", "Different file actions\n - Load a config\n - Save a config\n - Save all configs to connected host\n - Export data rows to CSV-files", "Step05") { ShowNextButton = false },
                    new Step("Element06", "Diagrams", "Different actions that are applied to all currently loaded diagrams", "Step06") { ShowNextButton = false },
                    
                new Step("Element03", "Regenerate", "Regenerates every currently loaded diagram", "Step03"),
                new Step("Element07", "Get help", "Find those information buttons to get help", "Step07"),
                ];
            }

            // Leaving Step00 stores the checkbox as the hide-on-startup setting and persists it.
            // The doable actions of Step01 and Step02 create a configuration and an empty diagram,
            // and these then advance the tour themselves.
            if (TourNavigator == null)
                return;
            TourNavigator.OnStepLeft("Step00").Execute(currentStep =>
            {
                if (currentStep.Content is ContentViewModel cwm)
                {
                    AppSettings.HideFeatureTourOnStartup = cwm.CheckBoxChecked;
                    SettingPropertyChanged("feature_tour_on_startup", cwm.CheckBoxChecked);
                }
            });
            TourNavigator.ForStep("Step01").AttachDoable(async (currentStep) =>
            {
                await AddConfiguration();
            });
            TourNavigator.ForStep("Step02").AttachDoable(async (currentStep) =>
            {
                await AddPlot(true);
            });
        }

        private void StartTour()
        {
            if (_FeatureTour == null)
                return;

            SettingsFlyoutOpen = false;
            _FeatureTour.Start();
        }

        /// <summary>
        /// Switches between the two languages: English becomes Deutsch, and any other language
        /// becomes English. The enum value is persisted as an int, and the notification text is
        /// built from the new language.
        /// </summary>
        [RelayCommand]
        private void SwapLanguage()
        {
            var chosenLanguage = AppLanguage.English;
            if (AppSettings.Language == AppLanguage.English)
                chosenLanguage = AppLanguage.Deutsch;

            AppSettings.ChangeLanguage(chosenLanguage);
            SettingPropertyChanged("language_id", (int)chosenLanguage);

            ShowGenericInformation("Language changed to: " + AppSettings.Language.ToString(), "Sprache geändert zu: " + AppSettings.Language.ToString());
        }

        /// <summary>
        /// Asks for a number with "3500" prefilled. The value is applied only when the dialog
        /// returns its text alternative (IsT0) and that text parses as an int; otherwise nothing
        /// changes. It is written to AppSettings only and not persisted through
        /// SettingPropertyChanged.
        /// </summary>
        [RelayCommand]
        private async Task ChangeMaxValuesPerFetchSetting()
        {
            var result = await _DialogService.SendUserInputRequest("", "", "3500");

            if (result.IsT0)
            {
                if (!int.TryParse(result.AsT0, out var resultValue))
                    return;

                AppSettings.MaximumValuesPerFetch = resultValue;
                ShowGenericInformation("Maximum values per data fetch set to: " + AppSettings.MaximumValuesPerFetch.ToString(), "Maxmimale Werteanzahl pro Abfrage geändert zu: " + AppSettings.MaximumValuesPerFetch.ToString());
            }
        }

        /// <summary>
        /// Turns on X sync for every plot and hides the bottom axis on all of them except the plot
        /// that is the final list element, so stacked plots share one axis at the bottom. The top
        /// axis is hidden everywhere. If the final element is a dashboard or meter analysis, no
        /// plot keeps its bottom axis.
        /// </summary>
        [RelayCommand]
        private void SyncAllX()
        {
            foreach (IAnalysationViewModel element in AnalysationElements)
            {
                if (element is not ScottPlotControlViewModel plot)
                    continue;

                if (plot != AnalysationElements[AnalysationElements.Count - 1])
                    plot.PlotControl.Plot.Axes.Bottom.IsVisible = false;
                else
                    plot.PlotControl.Plot.Axes.Bottom.IsVisible = true;

                plot.PlotControl.Plot.Axes.Top.IsVisible = false;

                plot.IsSynchedX = true;
                plot.RefreshPlot(true);
            }
        }

        /// <summary>
        /// Clears both sync flags and restores the normal axis layout of every plot: bottom axis
        /// shown, top axis hidden.
        /// </summary>
        [RelayCommand]
        private void UnSyncAll()
        {
            foreach (IAnalysationViewModel element in AnalysationElements)
            {
                if (element is not ScottPlotControlViewModel plot)
                    continue;

                plot.IsSynchedX = false;
                plot.IsSynchedY = false;
                plot.PlotControl.Plot.Axes.Top.IsVisible = false;
                plot.PlotControl.Plot.Axes.Bottom.IsVisible = true;
                plot.RefreshPlot(true);
            }
        }

        /// <summary>
        /// Only sets the Y sync flag; the axis visibility stays as it is.
        /// </summary>
        [RelayCommand]
        private void SyncAllY()
        {
            foreach (IAnalysationViewModel element in AnalysationElements)
            {
                if (element is not ScottPlotControlViewModel plot)
                    continue;

                plot.IsSynchedY = true;
                plot.RefreshPlot(true);
            }
        }

        /// <summary>
        /// Prompts for a name, prefilled with "Template_Unnamed". Cancelling or entering a blank
        /// name creates nothing, and callers detect this because ConfigurationSelected stays as it
        /// was. The new container starts with the JSON of an empty diagram list, and selecting it
        /// runs OnConfigurationSelectedChanged, which loads that empty list.
        /// </summary>
        [RelayCommand]
        private async Task AddConfiguration()
        {
            var name = await _DialogService.SendUserInputRequest(LanguageProvider.VVdialogs03, LanguageProvider.VVdialogs02, "Template_Unnamed");
            if (!name.IsT0)
                return;

            if (name.AsT0.Trim().IsNullOrWhiteSpace() || name.AsT0.Trim().IsNullOrEmpty())
                return;

            var configContentData = new List<DiagramData>();
            var json = FileHandler.SaveToJson(configContentData);

            var container = new ConfigurationContainer(json, name.AsT0.Trim());

            if (Configurations == null)
                Configurations = new ObservableCollection<ConfigurationContainer>() { container };
            else
                Configurations.Add(container);

            ConfigurationSelected = container;
            // The selection change above has normally already advanced the tour from Step01,
            // because the new container is last in Configurations. In that case this check fails
            // and the tour does not advance twice.
            TourNavigator.IfCurrentStepEquals("Step01").GoNext();
        }

        /// <summary>
        /// Saves a configuration list, by default all configurations, as one compressed JSON string
        /// in a per-user string data configuration. The user must confirm with Yes. A busy message
        /// with a cancel action is shown during the save, and exceptions are logged and reported.
        /// </summary>
        [RelayCommand]
        private async Task SaveGlobalConfigToDK(ObservableCollection<ConfigurationContainer> configurations = null)
        {
            try
            {
                // Flushes the workspace into the selected configuration first, so the saved list
                // includes the current configuration's latest state.
                SaveConfigurationToContainer();

                if (configurations == null)
                    configurations = Configurations;

                if (configurations == null)
                {
                    ShowGenericError("Nothing to save globally", "Nichts globales zu speichern");
                    return;
                }

                if (UserProfile == null)
                {
                    ShowGenericError("No user profile available", "Kein Benutzerprofil verfügbar");
                    return;
                }

                // Only Yes continues. No, Cancel, or a missing notification service (which yields
                // Cancelled) end the save without writing anything.
                var result = await ShowGenericYesNoCancel("Do you want to save?", "Wollen Sie speichern?");
                if (result != QuestionNotificationResult.Yes)
                    return;

                // A new token source is created for each save, so a cancel from an earlier save
                // does not affect this one.
                _TokenSource = new CancellationTokenSource();

                var busyMessage = new BusyMessage(true, "Saving Configuration", false);
                busyMessage.SetCancellable(_TokenSource.Cancel);
                _Messenger.Send(busyMessage);

                var configurationListAsJson = FileHandler.SaveToJson(configurations);
                var compressedJson = modWebsocket.CompressString(configurationListAsJson);

                // With GhostWritingUserName set, the name is built from it instead of the login
                // name. Example: for user "user1" the data configuration is named
                // "xVV_user1_GlobalConfig".
                var userName = GhostWritingUserName ?? UserProfile.LoginName;

                var dkToCreate = new clsDataKonfig
                {
                    sName = $"xVV_{userName}_GlobalConfig",
                    valuetyp = clsDataKonfig.DataKonfigTyp._String
                };
                // If a DK with that name already exists in the cache, the compressed JSON is
                // posted as its value and the method returns. Only when none exists is a new
                // string DK created with the value already set and sent as a create request that
                // carries the cancellation token.
                foreach (var dk in _Cache.NewDKCacheDictionary)
                {
                    if (dk.Value.sName == $"xVV_{userName}_GlobalConfig")
                    {
                        _Cache.WebsocketSender?.PostDKToWebsocket(dkToCreate, compressedJson);
                        _Messenger.Send(new BusyMessage(false, "Saving Configuration"));
                        ShowGenericSuccess("Global config saved", "Globale Konfiguration gespeichert");
                        return;
                    }
                }

                dkToCreate.LastValue = compressedJson;
                var dkToCreateAsList = new List<clsDataKonfig>(1) { dkToCreate };
                var dkAsString = modWebsocket.SerialiseAndCompress(dkToCreateAsList);
                _Cache.WebsocketSender?.SendSaveRequestAndWaitForAnswer(clsCacheBase.WebsocketMessageType.configsave_createdkscomp, dkAsString, _TokenSource.Token, 10, null, "v");

                ShowGenericSuccess("Global config saved", "Globale Konfiguration gespeichert");

                _TokenSource.Dispose();

            }
            catch (Exception ex)
            {
                _Logger.LogError(ex);
                ShowGenericError($"Saving global config: {ex.Message}", $"Globale konfiguration speichern: {ex.Message}");
            }
            finally
            {
                // Clears the busy indicator on every path, including errors and the early returns.
                _Messenger.Send(new BusyMessage(false, "Saving Configuration"));
            }
        }

        /// <summary>
        /// Reads the user's stored configuration list from their cached config DK (prefix "xVV_"),
        /// decompressing its last value, or starts from an empty string when the user has none. The
        /// given configuration is appended and the whole list is saved for that user by setting
        /// GhostWritingUserName temporarily. The finally block restores the previous value even if
        /// the save throws.
        /// </summary>
        private async Task SaveConfigToUser(clsUser user, ConfigurationContainer config)
        {
            var dk = DataHandler.GetConfigDKFromCache(_Cache, user.Benutzername, "xVV_");
            var json = "";
            if (dk != null)
                json = modWebsocket.DecompressString(dk.LastValue);

            var diagramData = FileHandler.LoadConfigurationFromJson(json);
            diagramData.Add(config);
            var ghostWritingUserName = GhostWritingUserName;
            GhostWritingUserName = user.Benutzername;
            try { await SaveGlobalConfigToDK(diagramData); }
            finally { GhostWritingUserName = ghostWritingUserName; }
        }

        /// <summary>
        /// Exports the plots one after another and adds up the data-row counts each ExportToCSV
        /// returns; dashboards and meter analyses are skipped. A total of zero gives an information
        /// notice instead of success. On failure the busy indicator for the export is cleared here.
        /// </summary>
        [RelayCommand]
        private async Task SaveCurrentDataRowsToCSV()
        {
            try
            {
                var count = 0;
                foreach (var scottPlotControl in AnalysationElements)
                {
                    if (scottPlotControl is not ScottPlotControlViewModel scottPlotVM)
                        continue;
                    count += await scottPlotVM.ExportToCSV();
                }
                if (count > 0)
                    ShowGenericSuccess($"Succesfully exported {count} datarows", $"{count} Datenreihen erfolgreich exportiert");
                else
                    ShowGenericInformation("No datarow exported", "Keine Datenreihe exportiert");
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex);
                ShowGenericError("CSV export failed", "CSV-Export fehlgeschlagen");
                _Messenger.Send(new BusyMessage(false, "Exporting to csv"));
            }
        }

        /// <summary>
        /// Saves into the selected configuration, then serialises the elements the same way again
        /// and writes them to a .vvcf file in a folder the user picks. The file name defaults to
        /// the configuration title plus "_Config". An existing file with that name is overwritten,
        /// and cancelling either dialog writes nothing.
        /// </summary>
        [RelayCommand]
        private async Task SaveCurrentConfigLocal()
        {
            SaveConfigurationToContainer();
            if (ConfigurationSelected == null)
                return;

            var configContentData = new List<DiagramData>();
            foreach (var element in AnalysationElements)
            {
                var data = DiagramData.InitializeData(element, _DashboardElementFactory);
                if (data is null)
                    continue;
                configContentData.Add(data);
            }

            var json = FileHandler.SaveToJson(configContentData);

            var taskResult = await _DialogService.SendUserInputRequest("File-Name", "", $"{ConfigurationSelected.Title}_Config");
            if (taskResult.IsT0)
            {
                System.Windows.Forms.FolderBrowserDialog dialog = new();
                var result = dialog.ShowDialog();

                if (result != System.Windows.Forms.DialogResult.OK)
                    return;

                var path = System.IO.Path.Combine(dialog.SelectedPath, taskResult.AsT0 + ".vvcf");
                await System.IO.File.WriteAllTextAsync(path, json);
                _Logger.LogInfo($"Successfully saved current config to {path}");
            }
        }

        /// <summary>
        /// OK, Yes or Continue from the file dialog all count as confirmation. Exceptions while
        /// reading or parsing are only logged; the user gets no notification.
        /// </summary>
        [RelayCommand]
        private async Task LoadNewConfigFromLocal()
        {
            try
            {
                OpenFileDialog openFileDialog = new()
                {
                    Filter = "vvcf files (*.vcfv)|*.vvcf|All files (*.*)|*.*"
                };
                var results = openFileDialog.ShowDialog();

                bool okResult = results switch
                {
                    DialogResult.OK or DialogResult.Yes or DialogResult.Continue => true,
                    _ => false,
                };
                 
                if (okResult)
                {
                    var content = await File.ReadAllTextAsync(openFileDialog.FileName);

                    // A new configuration is created before the diagrams are read, so the loaded
                    // elements go into that configuration. When its name dialog is cancelled, the
                    // selection stays as it was and the loaded diagrams are discarded.
                    var previousConfiguration = ConfigurationSelected;
                    await AddConfiguration();
                    if (ConfigurationSelected == previousConfiguration)
                        return;
                    await ReadDiagramsFromDiagramData(FileHandler.LoadDiagramDataFromJson(content));
                }
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex);
            }
        }

        /// <summary>
        /// With deleteAll, every element is dropped at once. Otherwise the text of
        /// CurrentSelectedTitle before the first comma is the title to delete, and every element
        /// with exactly that title is removed through its Remove method. Example: "Pressure,Temp"
        /// removes all elements titled "Pressure". With no title, a dialog notification is shown
        /// instead. Finally the selection is reset and the result is stored in the selected
        /// configuration.
        /// </summary>
        [RelayCommand]
        private async Task DeletePlot(bool deleteAll = false)
        {
            if (deleteAll)
            {
                AnalysationElements.Clear();
                SetPlotsListHasContent();
                
            }
            else
            {
                if (CurrentSelectedTitle.IsNullOrEmpty())
                    await _DialogService.SendNotification(LanguageProvider.VVdialogs04, LanguageProvider.VVdialogs05);
                else
                {
                    string title = CurrentSelectedTitle.Split(',')[0];
                    // The loop runs over a copy because the Remove methods change
                    // AnalysationElements while it iterates.
                    List<IAnalysationViewModel> list = AnalysationElements.ToList();
                    foreach (var element in list)
                    {
                        if (element.Title != title)
                            continue;
                        
                        if (element is ScottPlotControlViewModel scottPlotVM)
                        {
                            EventHandler<ScottPlot.RenderDetails> axisChanged = scottPlotVM.PlotControl.Plot.RenderManager.AxisLimitsChanged;
                            if (axisChanged != null)
                                axisChanged -= OnAxesChanged;

                            RemoveScottPlotControl(scottPlotVM);
                        }
                        else if (element is DashControlViewModel dashVM)
                            RemoveDashboardControl(dashVM);
                        else if (element is MeterAnalasysControlViewModel meterAnalasys)
                            RemoveMeterAnalasysControl(meterAnalasys);
                    }
                }
            }
            
            ResetAllSelectionProperties();
            SaveConfigurationToContainer();
        }

        [RelayCommand]
        private async Task RemoveByClick(IAnalysationViewModel vm)
        {
            if (vm is ScottPlotControlViewModel scottPlotVM)
                RemoveScottPlotControl(scottPlotVM);
            else if (vm is DashControlViewModel dashVM)
                RemoveDashboardControl(dashVM);
            else if (vm is MeterAnalasysControlViewModel meterAnalasys)
                RemoveMeterAnalasysControl(meterAnalasys);

            await Task.CompletedTask;
        }


        /// <summary>
        /// Moves the element one place up by removing it and reinserting it one index earlier; the
        /// first element stays where it is. Example: with four elements, the one at index 2 ends at
        /// index 1, and the former index 1 element shifts to 2. The first/last flags are then
        /// recomputed.
        /// </summary>
        [RelayCommand]
        private void MoveUp(IAnalysationViewModel vm)
        {
            var currentIndex = AnalysationElements.IndexOf(vm);
            if (currentIndex <= 0)
                return;

            AnalysationElements.RemoveAt(currentIndex);
            currentIndex--;
            AnalysationElements.Insert(currentIndex, vm);

            AnalysationElementsLastOrFirst();
        }

        /// <summary>
        /// Mirrors MoveUp in the other direction; the last element stays where it is.
        /// </summary>
        [RelayCommand]
        private void MoveDown(IAnalysationViewModel vm)
        {
            var currentIndex = AnalysationElements.IndexOf(vm);
            if (currentIndex >= AnalysationElements.Count - 1)
                return;

            AnalysationElements.RemoveAt(currentIndex);
            currentIndex++;
            AnalysationElements.Insert(currentIndex, vm);

            AnalysationElementsLastOrFirst();
        }

        /// <summary>
        /// Regenerates every element, whether plot, dashboard or meter analysis, and awaits each
        /// one before starting the next.
        /// </summary>
        [RelayCommand]
        private async Task RegenerateAll()
        {
            foreach (IAnalysationViewModel plot in AnalysationElements)
                await plot.RegeneratingCommand.ExecuteAsync(false);
        }

        [RelayCommand]
        private void ToggleNotificationSetting()
        {
            ShowInfoNotifications = !ShowInfoNotifications;
            AppSettings.ShowInfoNotifications = ShowInfoNotifications;
            SettingPropertyChanged("show_info_notifications_id", ShowInfoNotifications);
        }

        /// <summary>
        /// Flips which side the data list is on: true gives column 0 and false gives column 2. When
        /// configurations exist, the new column goes to every plot in all stored configuration
        /// lists; otherwise it goes to the current workspace. The value is persisted under
        /// "data_list_is_left_id".
        /// </summary>
        [RelayCommand]
        private void ToggleDataIsLeftSetting()
        {
            var value = !AppSettings.DataListIsLeft;
            AppSettings.DataListIsLeft = value;
            var newColValue = value == true ? 0 : 2;

            if (Configurations != null)
            {
                var analysationElements = Configurations.Select(x => x.AnalysationElements).Where(x => x is not null);
                foreach (var vmList in analysationElements)
                {
                    foreach (var elem in vmList)
                    {
                        if (elem is ScottPlotControlViewModel spVM)
                            spVM.DataColumn = newColValue;
                    }
                }
            }
            else
            {
                foreach (var elem in AnalysationElements)
                {
                    if (elem is ScottPlotControlViewModel spVM)
                        spVM.DataColumn = newColValue;
                }
            }

            SettingPropertyChanged("data_list_is_left_id", value);
        }

        /// <summary>
        /// Shares the grid height, minus 55, evenly between the elements after reserving 20 per
        /// element. Example: with the initial 10000 and three elements, (9945 − 60) / 3 gives 3295
        /// each. If the height left is less than 220 per element, every element gets a fixed 400
        /// instead: a height of 700 with three elements gives 645 &lt; 660, so each gets 400.
        /// </summary>
        [RelayCommand]
        public void FitAllPlots()
        {
            if (AnalysationElements.IsNullOrEmpty())
            {
                ShowGenericError("No diagrams available to fit", "Keine Diagramme existieren zum anpassen");
                return;
            }

            var gridSizeToUse = GridHeightGet - 55;
            if (gridSizeToUse - (220 * AnalysationElements.Count) < 0)
            {
                foreach (var elem in AnalysationElements)
                    elem.Height = 400;
                return;
            }
            
            foreach (var elem in AnalysationElements)
                elem.Height = (gridSizeToUse - (20 * AnalysationElements.Count)) / AnalysationElements.Count;
        }

        /// <summary>
        /// Replaces the workspace with elements rebuilt from stored data, one after another, and
        /// skips null entries. The element kind depends on which collections are present:
        /// DashboardElements makes a dashboard, otherwise MeterElements makes a meter analysis,
        /// otherwise a plot. Each element goes through its Init method, so handlers and flags are
        /// set as for new elements.
        /// </summary>
        [RelayCommand]
        private async Task ReadDiagramsFromDiagramData(List<DiagramData> configContentData)
        {
            AnalysationElements.Clear();
            
            foreach (var data in configContentData)
            {
                if (data is null)
                    continue;
                else if (data.DashboardElements == null)
                {
                    if (data.MeterElements == null)
                    {
                        var newPlot = new ScottPlotControlViewModel(_Cache, _Cache.WebsocketSender, _Messenger, LanguageProvider, NotificationService, _LocalStorageService, data);
                        newPlot.InitializeFromData(data);

                        await InitDiagram(newPlot);
                    }
                    else
                    {
                        MeterAnalasysControlViewModel meterAnalasys = new(_Messenger, _Cache, _Cache.WebsocketSender, LanguageProvider, NotificationService, _LocalStorageService, false);
                        meterAnalasys.InitializeFromData(data);

                        InitMeterAnalasys(meterAnalasys);
                    }
                }
                else
                {
                    DashControlViewModel dash = new(_Messenger, LanguageProvider, NotificationService, _Cache, _Cache.WebsocketSender, _DashboardElementFactory, false);
                    dash.InitializeFromData(data);

                    InitDashboard(dash);
                }      
            }

            ShowGenericInformation("Initialization done", "Initialisierung fertig");
        }

        [RelayCommand]
        private void ClearDataHandler()
        {
            DataHandler.GetInstance(NotificationService).Reset();
        }

        /// <summary>
        /// Builds temporary plot view models that are never added to the workspace, regenerates
        /// each in turn and collects their signal plots into one list.
        /// </summary>
        [RelayCommand]
        private async Task<List<SignalPlotContainer>> ReadSignalsFromDiagramData(List<DiagramData> diagrams)
        {
            List<SignalPlotContainer> signals = new();

            foreach (var data in diagrams)
            {
                var newPlot = new ScottPlotControlViewModel(_Cache, _Cache.WebsocketSender, _Messenger, LanguageProvider, NotificationService, _LocalStorageService, data);
                newPlot.InitializeFromData(data);

                await newPlot.RegeneratingCommand.ExecuteAsync(false);
                signals.AddRange(newPlot.SignalPlots);
            }

            return signals;
        }
        #endregion

        #region UiTriggerd
        /// <summary>
        /// Marks every element as a possible drop target and highlights the border of the formula
        /// editor. This view model's own DraggingActive is set only when there is text to show.
        /// DraggedItemText keeps its value after StopDragging until the next drag starts.
        /// </summary>
        public void StartDragging(string text)
        {
            foreach (IAnalysationViewModel elem in AnalysationElements)
                elem.DraggingActive = true;

            if (!text.IsNullOrEmpty())
                DraggingActive = true;

            FormulaEditControl.HighlightBorderVisibility = true;
            DraggedItemText = text;
        }

        public void StopDragging()
        {
            foreach (IAnalysationViewModel elem in AnalysationElements)
                elem.DraggingActive = false;

            DraggingActive = false;

            FormulaEditControl.HighlightBorderVisibility = false;
        }
        #endregion

        #region Events Subscribed

        private void TimeSpanPicker_InputCancelled(object sender, EventArgs e)
        {
            TimeSpanPicker.InputConfirmed -= TimeSpanPicker_InputConfirmed;
            TimeSpanPicker.InputCancelled -= TimeSpanPicker_InputCancelled;

            GlobalTimespanPickerVisible = false;
        }

        /// <summary>
        /// Applies the confirmed range to every plot; dashboards and meter analyses keep their own
        /// range. With IsSaveOnly the range is stored without regenerating; otherwise all elements
        /// are regenerated in order.
        /// </summary>
        private async void TimeSpanPicker_InputConfirmed(object sender, TimeSpanConfirmedEventArgs e)
        {
            TimeSpanPicker.InputConfirmed -= TimeSpanPicker_InputConfirmed;
            TimeSpanPicker.InputCancelled -= TimeSpanPicker_InputCancelled;

            foreach (var element in AnalysationElements)
            {
                if (element is not ScottPlotControlViewModel scottPlotVM)
                    continue;

                scottPlotVM.DateFrom = e.FromDate;
                scottPlotVM.DateTo = e.ToDate;
            }

            GlobalTimespanPickerVisible = false;

            if (e.IsSaveOnly)
                ShowGenericSuccess("New gloabl timespan saved", "Neue globale Zeitspanne gespeichert");
            else
            {
                await RegenerateAll();
                ShowGenericSuccess("New global timespan applied", "Neue globale Zeitspanne angewandt");
            }
        }

        /// <summary>
        /// Any element refresh writes the workspace snapshot into the selected configuration, which
        /// keeps it current without an explicit save.
        /// </summary>
        private void OnRefreshed(object sender, EventArgs e)
        {
            SaveConfigurationToContainer();
        }

        /// <summary>
        /// Forwards the cursor coordinates to every plot, including the sender, so the markers move
        /// together across all diagrams.
        /// </summary>
        private void OnMouseMoved(object sender, MouseMoveEventArgs e)
        {
            var senderPlot = sender as ScottPlotControlViewModel;
            if (senderPlot == null)
                return;

            foreach (var elem in AnalysationElements)
            {
                if (elem is not ScottPlotControlViewModel scottPlotVM)
                    continue;

                scottPlotVM.MoveMarker(e.Cords);
            }
        }

        private void HandleOpenDkPanelMessage(object sender, OpenDkPanelMessage e)
        {
            ToggleDKPanelVis(e.FromAnalysationControl);
        }

        private void HandleDragStartedMessage(object sender, DragStartedMessage e)
        {
            StartDragging(e.Text);
        }

        private void HandleDragFinishedMessage(object sender, DragFinishedMessage e)
        {
            StopDragging();
        }

        private void FormulaEditControl_InputCancelled(object sender, EventArgs e)
        {
            FormulaEditControlVisible = false;
        }

        /// <summary>
        /// A confirmed formula becomes a new diagram. AddPlot(false) also takes in any current
        /// selection, and then the formula is added and the diagram is regenerated with true.
        /// Nothing happens if AddPlot returns null because no configuration could be created.
        /// </summary>
        private async void FormulaEditControl_InputConfirmed(object sender, FormulaConfirmedEventArgs e)
        {
            var addedControl = await AddPlot(false);
            if (addedControl == null)
                return;
            
            addedControl.AddFormulaCommand.Execute(e.FormulaInstance);
            await addedControl.RegeneratingCommand.ExecuteAsync(true);
        }

        /// <summary>
        /// Copies one plot's axis limits to the other plots. It stops when there is at most one
        /// element, when the sender is not a Plot, when the plot holds no SignalXY, Scatter or
        /// BarPlot, or when no workspace plot owns it. X limits are copied only when both source
        /// and target have X sync on, and Y limits likewise. So a plot with only Y sync follows
        /// vertical zoom but keeps its own X range.
        /// </summary>
        private void OnAxesChanged(object sender, ScottPlot.RenderDetails e)
        {
            if (AnalysationElements.Count <= 1)
                return;

            var changedPlot = sender as ScottPlot.Plot;
            if (changedPlot == null)
                return;

            if (!changedPlot.PlottableList.Any(x => x is ScottPlot.Plottables.SignalXY || x is ScottPlot.Plottables.Scatter || x is ScottPlot.Plottables.BarPlot))
                return;

            var changedPlotLimits = changedPlot.Axes.GetLimits();

            var senderVm = AnalysationElements.Where(x => x is ScottPlotControlViewModel xvm && xvm.PlotControl.Plot == changedPlot);
            if (!senderVm.Any())
                return;
            var senderAxisSync = senderVm.FirstOrDefault() as ScottPlotControlViewModel;
            if (senderAxisSync == null)
                return;

            foreach (var elem in AnalysationElements)
            {
                if (elem is not ScottPlotControlViewModel plot)
                    continue;
                if (plot.PlotControl.Plot == changedPlot)
                    continue;

                // The handler is detached from the target while its limits are set and reattached
                // before the refresh, so changing limits here cannot re-enter this handler through
                // the target's event during the update.
                plot.PlotControl.Plot.RenderManager.AxisLimitsChanged -= OnAxesChanged;

                if (plot.IsSynchedX && senderAxisSync.IsSynchedX)
                    plot.PlotControl.Plot.Axes.SetLimitsX(changedPlotLimits.XRange.Min, changedPlotLimits.XRange.Max);

                if (plot.IsSynchedY && senderAxisSync.IsSynchedY)
                    plot.PlotControl.Plot.Axes.SetLimitsY(changedPlotLimits.YRange.Min, changedPlotLimits.YRange.Max);

                
                plot.PlotControl.Plot.RenderManager.AxisLimitsChanged += OnAxesChanged;

                plot.RefreshPlot(true);
            }

        }

        /// <summary>
        /// Shows a DK in the pop-up. The sender becomes PopOutSender and the DK becomes the current
        /// selection, so AddPlot can create a diagram from it with the sender's date range. The
        /// sender, and every plot holding a DK with the same sName, get ShowInPopOut false until
        /// the pop-up closes.
        /// </summary>
        private void OnPopOutPressed(object sender, DataKonfigEventArgs e)
        {
            if (e == null || sender is not ScottPlotControlViewModel)
                return;
            var senderVM = sender as ScottPlotControlViewModel;
            if (senderVM is null)
                return;

            PopOutSender = senderVM;
            CurrentSelectedDataKonfig = e.DK;

            PopOutSender.ShowInPopOut = false;

            PopUpIsOpen = true;

            var dkToSearch = e.DK.sName;
            var otherPlots = AnalysationElements.Where(x => x is ScottPlotControlViewModel xvm && xvm.DataKonfigs.Any(x => x.sName == dkToSearch));
            foreach (var otherPlot in otherPlots)
                otherPlot.ShowInPopOut = false;
        }

        /// <summary>
        /// Same steps as the DK overload, except that other plots are matched by the formula's
        /// Name.
        /// </summary>
        private void OnPopOutPressed(object sender, FormulaEventArgs e)
        {
            if (e == null || sender is not ScottPlotControlViewModel)
                return;
            var senderVM = sender as ScottPlotControlViewModel;
            if (senderVM is null)
                return;

            PopOutSender = senderVM;
            CurrentSelectedFormula = e.Formula;

            PopOutSender.ShowInPopOut = false;

            PopUpIsOpen = true;

            var formulaName = e.Formula.Name;
            var otherPlots = AnalysationElements.Where(x => x is ScottPlotControlViewModel xvm && xvm.FormulaInstances.Any(x => x.Name == formulaName));
            foreach (var otherPlot in otherPlots)
                otherPlot.ShowInPopOut = false;
        }

        /// <summary>
        /// Same steps as the DK overload, except that other plots are matched by the CSV import's
        /// Name.
        /// </summary>
        private void OnPopOutPressed(object sender, CsvDataEventArgs e)
        {
            if (e == null || sender is not ScottPlotControlViewModel)
                return;
            var senderVM = sender as ScottPlotControlViewModel;
            if (senderVM is null)
                return;

            PopOutSender = senderVM;
            CurrentSelectedCsvImport = e.CsvData;

            PopOutSender.ShowInPopOut = false;

            PopUpIsOpen = true;

            var csvName = e.CsvData.Name;
            var otherPlots = AnalysationElements.Where(x => x is ScottPlotControlViewModel xvm && xvm.CsvData.Any(x => x.Name == csvName));
            foreach (var otherPlot in otherPlots)
                otherPlot.ShowInPopOut = false;
        }

        #endregion

        #region Property Changed

        /// <summary>
        /// Loads the chosen configuration into the workspace, and null clears everything. A
        /// configuration that already holds element view models gets a new list with those same
        /// instances, so switching back keeps the live plots and their state. Otherwise the
        /// elements are rebuilt from its JSON. Both paths end by saving back, which gives a freshly
        /// loaded configuration its stored element list for the next switch.
        /// </summary>
        async partial void OnConfigurationSelectedChanged(ConfigurationContainer value)
        {
            if (value == null)
            {
                AnalysationElements.Clear();
                ResetAllSelectionProperties();
                return;
            }

            if (value.AnalysationElements != null)
            {
                ResetAllSelectionProperties();
                AnalysationElements.Clear();
                AnalysationElements = new BindingList<IAnalysationViewModel>(value.AnalysationElements.ToList());
                AnalysationElements.RaiseListChangedEvents = true;
                SaveConfigurationToContainer();
                return;
            }

            await ReadDiagramsFromDiagramData(FileHandler.LoadDiagramDataFromJson(value.Json));
            SaveConfigurationToContainer();
        }

        /// <summary>
        /// The generated setter calls this as well as the one-argument hook. It advances the tour
        /// from Step01 only when the new selection is the last configuration in the list, as it is
        /// right after AddConfiguration adds it.
        /// </summary>
        partial void OnConfigurationSelectedChanged(ConfigurationContainer oldValue, ConfigurationContainer newValue)
        {
            if (newValue == null || Configurations == null || Configurations[Configurations.Count - 1] != newValue)
                return;

            TourNavigator.IfCurrentStepEquals("Step01").GoNext();
        }

        /// <summary>
        /// Runs only when the whole list is replaced. Adding to or removing from the same list does
        /// not trigger it, which is why the Add and Remove methods call SetPlotsListHasContent
        /// themselves.
        /// </summary>
        partial void OnAnalysationElementsChanged(BindingList<IAnalysationViewModel> value)
        {
            SetPlotsListHasContent();
        }

        partial void OnSettingsFlyoutOpenChanged(bool oldValue, bool newValue)
        {
            SettingsOpenEvent(newValue);
        }

        /// <summary>
        /// Opening the pop-up needs no action here; only closing it restores ShowInPopOut on all
        /// plots.
        /// </summary>
        partial void OnPopUpIsOpenChanged(bool value)
        {
            if (value)
                return;

            foreach (var plot in AnalysationElements.Where(x => x is ScottPlotControlViewModel))
                plot.ShowInPopOut = true;
        }

        /// <summary>
        /// The DK filter reads this property as well as OnlyHistoryValues and
        /// AddDKsForMeterAnalysation, so a change to any of the three re-runs the filter over the
        /// view.
        /// </summary>
        partial void OnDataKonfigsViewFilterChanged(string value)
        {
            DataKonfigsView?.Refresh();
        }

        partial void OnOnlyHistoryValuesChanged(bool value)
        {
            DataKonfigsView?.Refresh();
        }

        partial void OnAddDKsForMeterAnalysationChanged(bool value)
        {
            DataKonfigsView?.Refresh();
        }

        #endregion

        #region Helpers

        private void SetPlotsListHasContent()
        {
            if (AnalysationElements.Count > 0)
                PlotsListHasContent = true;
            else
                PlotsListHasContent = false;
        }

        /// <summary>
        /// Recomputes IsNotFirst and IsNotLast from the list positions. Example: with three
        /// elements, index 0 gets IsNotFirst false, index 2 gets IsNotLast false, and index 1 gets
        /// true for both. If the last element is a plot, its bottom axis is made visible and
        /// redrawn, so after a move or removal the new bottom plot gets back an axis that SyncAllX
        /// may have hidden. An empty list changes nothing.
        /// </summary>
        private void AnalysationElementsLastOrFirst()
        {
            var maxIndex = AnalysationElements.Count - 1;
            if (maxIndex < 0)
                return;

            foreach (var elem in AnalysationElements)
            {
                var index = AnalysationElements.IndexOf(elem);
                if (index == -1)
                    continue;

                if (index == maxIndex)
                    elem.IsNotLast = false;
                else
                    elem.IsNotLast = true;

                if (index == 0)
                    elem.IsNotFirst = false;
                else
                    elem.IsNotFirst = true;

                if (elem.IsNotLast || elem is not ScottPlotControlViewModel vm)
                    continue;

                vm.PlotControl.Plot.Axes.Bottom.IsVisible = true;

                vm.RefreshPlot(true);
            }
        }

        private bool CheckForAutoGeneration(clsDataKonfig dk)
        {
            var result = dk.IsAutogenerated();

            if (result && !_EmsMeterDKs.Contains(dk) && dk.sName.Contains("_ems") && dk.sName.Contains("_meter"))
                _EmsMeterDKs.Add(dk);

            return result;
        }

        /// <summary>
        /// True if the name of some recorded ems meter DK contains this DK's name as a substring.
        /// Example: "pump1" matches "pump1_ems_meter", and it also matches "pump10_ems_meter".
        /// </summary>
        private bool HasAutoGeneratedMeterDKs(clsDataKonfig dk)
        {
            return _EmsMeterDKs.Any(x => x.sName.Contains(dk.sName));
        }

        /// <summary>
        /// Silent while an Init method runs or when info notifications are off. Otherwise it shows
        /// the English text when the language is English and the German text for any other
        /// language, with an empty header. ShowGenericSuccess below follows the same rules.
        /// </summary>
        private void ShowGenericInformation(string english, string german)
        {
            if (!_InitDone || !ShowInfoNotifications)
                return;

            if (AppSettings.Language == AppLanguage.English)
                NotificationService?.ShowInformation("", english, TextNotificationArgs.Headerless);
            else
                NotificationService?.ShowInformation("", german, TextNotificationArgs.Headerless);
        }

        private void ShowGenericSuccess(string english, string german)
        {
            if (!_InitDone || !ShowInfoNotifications)
                return;

            if (AppSettings.Language == AppLanguage.English)
                NotificationService?.ShowSuccess("", english, TextNotificationArgs.Headerless);
            else
                NotificationService?.ShowSuccess("", german, TextNotificationArgs.Headerless);
        }

        /// <summary>
        /// Unlike the information and success helpers, errors ignore _InitDone and
        /// ShowInfoNotifications; they are always passed on whenever a notification service exists.
        /// </summary>
        public void ShowGenericError(string english, string german)
        {
            if (AppSettings.Language == AppLanguage.English)
                NotificationService?.ShowError("", english, TextNotificationArgs.Headerless);
            else
                NotificationService?.ShowError("", german, TextNotificationArgs.Headerless);
        }

        private async Task<QuestionNotificationResult> ShowGenericYesNoCancel(string english, string german)
        {
            if (AppSettings.Language == AppLanguage.English)
            {
                return await ShowYesNoCancelAsync("", english, TextNotificationArgs.Headerless);
            }
            else
            {
                return await ShowYesNoCancelAsync("", german, TextNotificationArgs.Headerless);
            }
        }

        /// <summary>
        /// Without a notification service the answer is Cancelled. WaitForSelection runs on a
        /// thread-pool thread and is awaited, so the calling thread is not held while the user
        /// decides.
        /// </summary>
        private async Task<QuestionNotificationResult> ShowYesNoCancelAsync(string header, string message, NotificationArgs args)
        {
            var yesNoCancel = NotificationService?.ShowYesNoCancel(header, message, args);

            if (yesNoCancel is null)
                return QuestionNotificationResult.Cancelled;

            return await Task.Run(yesNoCancel.WaitForSelection);
        }
        #endregion
    }
}
