/*
 * Drives an interactive WPF ScottPlot diagram: it builds the plot control, runs commands from the
 * diagram menu and popups, and turns raw mouse input into line dragging, right-drag X-range
 * selection, legend hit tests, wheel zoom and series selection. Mouse handlers share drag state:
 * MouseDown picks _PlottableBeingDragged, MouseMove moves it or sets the cursor, and MouseUp
 * clears it and re-enables the input processor. Data is added through AddData and then
 * RegeneratePlot, so adding and redrawing always happen as a pair. A time-span picker is rebuilt
 * on each open and detaches its handlers when confirmed or cancelled. A feature tour is built per
 * call and keyed by Title.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using HandyControl.Controls;
using HandyControl.Data;
using ScottPlot;
using ScottPlot.Plottables;
using ScottPlot.WPF;
using GalreRio;
using SiMon_Classes;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels.Base;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ThinkSharp.FeatureTouring;
using ThinkSharp.FeatureTouring.Navigation;
using ThinkSharp.FeatureTouring.Models;
using Path = System.IO.Path;
using SiMon_Common.Interfaces.Services;

namespace IxvaNor.Controls.WPF.ViewModels;

public partial class ScottPlotControlViewModel : ScottPlotControlViewModelBase
{
    /// <summary>
    /// Bound cursor for the plot area; the mouse handlers switch it between Arrow, SizeNS (near a
    /// line) and No (over the legend).
    /// </summary>
    [ObservableProperty]
    private System.Windows.Input.Cursor _cursor = Cursors.Arrow;

    /// <summary>
    /// Colour picked in the colour popup; SelectColor seeds it from the container's colour, and
    /// CloseAllPopups resets it to white.
    /// </summary>
    [ObservableProperty]
    private SolidColorBrush _SelectedBrush = Brushes.White;

    /// <summary>
    /// Replaced by a new instance each time OpenTimeSpanPicker runs, so handlers must be attached
    /// to the current instance.
    /// </summary>
    [ObservableProperty]
    private TimeSpanPickerViewModel _TimeSpanPicker;

    /// <summary>
    /// Built by InitNavigation and cleared by the navigator's closed callback; StartTour does
    /// nothing while it is null.
    /// </summary>
    private Tour? _FeatureTour = null;
    public IFeatureTourNavigator? TourNavigator { get; set; } = FeatureTour.GetNavigator();

    #region Main
    /// <summary>
    /// Starts with an empty WpfPlot and a picker without dates; snapped screenshots go to
    /// Screenshot_Snapped, which copies them to the clipboard.
    /// </summary>
    public ScottPlotControlViewModel(clsCacheBase cache, IWebsocketSender sender, IMessenger messenger, ILanguageProvider languageProvider, INotificationManagerService notificationService, ILocalStorageService localStorageService, DiagramData data) : base(cache, sender, data, languageProvider, localStorageService, notificationService, messenger)
    {
        PlotControl = new WpfPlot();
        TimeSpanPicker = new TimeSpanPickerViewModel(LanguageProvider);
        Screenshot.Snapped += Screenshot_Snapped;
    }

    /// <summary>
    /// Each call yields a new, separate WpfPlot.
    /// </summary>
    protected override IPlotControl CreateEmptyPlotContol()
    {
        return new WpfPlot();
    }

    #endregion

    #region Commands

    #region Diagram Menu

    /// <summary>
    /// ExportToCSV returns how many files were saved, so zero means every save dialog was cancelled
    /// or no series had values.
    /// </summary>
    [RelayCommand]
    private async Task Export()
    {
        try
        {
            int count = await ExportToCSV();
            if (count > 0) ShowGenericSuccess($"Succesfully exported {count} datarows", $"{count} Datenreihen erfolgreich exportiert"); else ShowGenericInformation("No datarow exported", "Keine Datenreihe exportiert");
        }
        catch
        {
            // The busy indicator is switched off here because an exception may be thrown after
            // ExportToCSV has shown it.
            ShowGenericError("CSV export failed", "CSV-Export fehlgeschlagen");
            _Messenger.Send(new BusyMessage(false, "Exporting to csv"));
        }
    }

    /// <summary>
    /// Parses with the current culture, so the decimal separator must match the user's locale.
    /// Example: "3,14159" under German culture gives 3.14159, and the label becomes "3.14". Popups
    /// are closed whether or not parsing worked.
    /// </summary>
    [RelayCommand]
    private void LinePositionConfirmed()
    {
        if (LineToChange == null || !double.TryParse(LinePositionText, out double yValue)) { ShowGenericError("Number is not valid", "Die eingegebene Zahl ist nicht gültig"); }
        else
        {
            LineToChange.Y = yValue;
            string linePosition = $"{yValue:0.00}";
            LineToChange.Text = linePosition;
            RefreshPlot(true);
            ShowGenericInformation("Line position changed succesfully to: " + linePosition, "Linien Position erfolgreich gesetzt auf: " + linePosition);
        }
        CloseAllPopups();
    }

    /// <summary>
    /// Closes other popups first so only the colour popup is open, and remembers the container so
    /// UpdateSignalColorFromPopup knows which series to recolour.
    /// </summary>
    [RelayCommand]
    private void SelectColor(IPlotContainer plotContainer)
    {
        CloseAllPopups();
        ColorSelectionVisibility = true;
        CurrentColorSelectedContainer = plotContainer;
        // Converts the System.Drawing colour of the container into a WPF colour, keeping alpha,
        // for the brush editor.
        var initColor = System.Windows.Media.Color.FromArgb(plotContainer.Color.A, plotContainer.Color.R, plotContainer.Color.G, plotContainer.Color.B);
        SelectedBrush = new SolidColorBrush(initColor);
    }

    /// <summary>
    /// The tour is rebuilt on every start so the step texts follow the language and Title that
    /// apply now.
    /// </summary>
    [RelayCommand]
    private void StartFeatureTour()
    {
        InitNavigation();
        StartTour();
    }

    /// <summary>
    /// Step IDs and target names are prefixed with Title so several diagrams can each run their own
    /// tour without their steps clashing.
    /// </summary>
    private void InitNavigation()
    {
        _FeatureTour = new Tour()
        {
            Name = Title + "Diagram Tour",
            ShowNextButtonDefault = true,
        };

        // Only German gets the German texts; every other language falls back to English.
        if (AppSettings.Language == AppLanguage.Deutsch)
        {
            _FeatureTour.Steps =
            [
                new(Title + "01Dia", "Diagramm", "Diagramme erlauben es dem Benutzer Wertänderungen frei zu analysieren und zu visualisieren", Title + "Step01Dia"),
                new(Title + "02Dia", "Verwaltungsebene", "Die Verwaltungsebene enthält drei Tabulatoren,\nwelche verschiedene Aufgaben erfüllen", Title + "Step02Dia"),
                new(Title + "03Dia", "Daten", "Die im Diagramm enthaltenen Daten werden hier mit weiteren\nDetails aufgelistet und lassen sich ebenfalls editieren", Title + "Step03Dia"),
                new(Title + "04Dia", "Einstellungen", "Hier befinden sich jegliche Einstellungen welche ebenfalls im Rechtsklick-Menü enthalten sind", Title + "Step04Dia"),
                new(Title + "05Dia", "Zeitspannen", "Hier lassen sich Vorlagen für Zeitspannen anwenden und auch eigene erstellen", Title + "Step05Dia"),
                new(Title + "06Dia", "Diagrammtypen", "Der Diagrammtyp (Liniendiagramm, Balkendiagramm und gestapeltes Diagramm) ist hier auswählbar.\nNicht immer ist jeder Diagrammtyp sinnvoll", Title + "Step06Dia"),
                new(Title + "07Dia", "Interaktion", "Hier kann der Benutzer zwischen freier und beschränkter Interaktion wechseln", Title + "Step07Dia"),
                new(Title + "08Dia", "Linksklick", new ContentImageViewModel() { Text = "Ziehen des Diagramminhalts mit Linksklick" }, Title + "Step08Dia") { ContentDataTemplateKey = "ImageTemplateLeftDragGif" },
                new(Title + "09Dia", "Rechtsclick", new ContentImageViewModel() { Text = "Vergrößern der X-Achse mit einem Rechtsclick + ziehen" }, Title + "Step09Dia") { ContentDataTemplateKey = "ImageTemplateRightDragGif" },
                new(Title + "10Dia", "Scrollen", new ContentImageViewModel() { Text = "Ändern der X-Achse mit dem scrollen des Mausrades" }, Title + "Step10Dia") { ContentDataTemplateKey = "ImageTemplateScrollingGif" },
                new(Title + "11Dia", "Kontext Menü", new ContentImageViewModel() { Text = "Öffne eine Kontext Menü für mehr Optionen" }, Title + "Step11Dia") { ContentDataTemplateKey = "ImageTemplateContextMenuGif" },
            ];
        }
        else
        {
            _FeatureTour.Steps =
            [
                new(Title + "01Dia", "Diagram", "Diagrams allow the user to freely analyze and visualize value changes", Title + "Step01Dia"),
                new(Title + "02Dia", "Management Level", "The management level contains three tabs,\neach serving different purposes", Title + "Step02Dia"),
                new(Title + "03Dia", "Data", "The data included in the diagram is listed here with\nadditional details and can also be edited", Title + "Step03Dia"),
                new(Title + "04Dia", "Settings", "All settings found here are also available in the right-click menu", Title + "Step04Dia"),
                new(Title + "05Dia", "Time Spans", "Templates for time spans can be applied here, and custom ones can also be created", Title + "Step05Dia"),
                new(Title + "06Dia", "Diagram Types", "The diagram type (line chart, bar chart, and stacked chart) can be selected here.\nNot every type is always suitable", Title + "Step06Dia"),
                new(Title + "07Dia", "Interaction", "Here the user can switch between free and restricted interaction", Title + "Step07Dia"),
                new(Title + "08Dia", "Leftclick", new ContentImageViewModel() { Text = "Moving the diagram content by dragging with the left mouse button" }, Title + "Step08Dia") { ContentDataTemplateKey = "ImageTemplateLeftDragGif" },
                new(Title + "09Dia", "Rechtsclick", new ContentImageViewModel() { Text = "Enlarge the X-Axis by dragging with the left mouse button" }, Title + "Step09Dia") { ContentDataTemplateKey = "ImageTemplateRightDragGif" },
                new(Title + "10Dia", "Scrolling", new ContentImageViewModel() { Text = "Change the X-Axis by scrollen the mousewheel" }, Title + "Step10Dia") { ContentDataTemplateKey = "ImageTemplateScrollingGif" },
                new(Title + "11Dia", "Context menu", new ContentImageViewModel() { Text = "Open a context menu with more options" }, Title + "Step11Dia") { ContentDataTemplateKey = "ImageTemplateContextMenuGif" },
            ];
        }

        // When the navigator reports the tour closed, the tour reference is dropped so the next
        // start builds a new one.
        TourNavigator?.OnClosed().Execute((x) =>
        {
            _FeatureTour = null;
            Title = Title!.ToString();
        });
    }

    /// <summary>
    /// Must follow InitNavigation, which creates the tour that gets started here.
    /// </summary>
    private void StartTour()
    {
        if (_FeatureTour is null)
            return;

        _FeatureTour.Start();
    }

    /// <summary>
    /// Whenever the current step's ID equals matchingID, the navigator moves the tour on.
    /// </summary>
    protected override void GoNextIf(string? matchingID) => TourNavigator!.IfCurrentStepEquals(matchingID!).GoNext();
    #endregion

    #region Popup
    /// <summary>
    /// Only one source is added per call, checked in this order: data configuration, then formula,
    /// then CSV import.
    /// </summary>
    [RelayCommand]
    private async Task AddFromPopUp(ScottPlotViewModel vm)
    {
        if (vm.CurrentSelectedDataKonfig is not null)
        {
            AddData(vm.CurrentSelectedDataKonfig, false);
            await RegeneratePlot(true, false);
        }
        else if (vm.CurrentSelectedFormula is not null)
        {
            AddData(vm.CurrentSelectedFormula, false);
            await RegeneratePlot(true, false);
        }
        else if (vm.CurrentSelectedCsvImport is not null)
        {
            AddData(vm.CurrentSelectedCsvImport, false);
            await RegeneratePlot(true, false);
        }
    }

    /// <summary>
    /// Looks up the first cached data configuration whose sName matches; if there is no match,
    /// nothing is added or redrawn.
    /// </summary>
    [RelayCommand]
    private async Task AddDK(string sName)
    {
        var dataKonfig = Cache.NewDKCacheDictionary.FirstOrDefault(x => x.Value.sName == sName).Value;
        if (dataKonfig == null) return;
        AddData(dataKonfig, false);
        await RegeneratePlot(true, false);
    }

    /// <summary>
    /// Builds a context menu on the fly with one entry per usable formula; choosing an entry runs
    /// StartFormulaVariableSelectionCommand with that formula.
    /// </summary>
    [RelayCommand]
    protected void OpenFormulaSelection()
    {
        var provider = FormulaProvider.GetInstance(_LocalStorageService);
        if (provider.Formulas.IsNullOrEmpty())
        {
            ShowGenericError("No formulas available", "Keine Formeln verfügbar");
            return;
        }

        var menu = new System.Windows.Controls.ContextMenu();

        foreach (var formula in provider.Formulas)
        {
            // Formulas with errors are left out, as are those needing more variables than the plot
            // has sources. Example: 2 data configurations plus 1 formula instance gives 3, so a
            // 4-variable formula is skipped.
            if (formula.HasError || formula.Variables.Count > DataKonfigs.Count + FormulaInstances.Count) continue;
            var item = new MenuItem
            {
                Command = StartFormulaVariableSelectionCommand,
                CommandParameter = formula,
                Margin = new Thickness(-10, 0, -10, 0),
                Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(149, 184, 191)),
                Header = formula.Formula,
            };

            menu.Items.Add(item);
        }

        // An empty menu means every formula was filtered out; the user is told the variable limit
        // instead of seeing an empty menu.
        if (menu.Items.Count <= 0)
        {
            var varCount = DataKonfigs.Count + FormulaInstances.Count;
            ShowGenericInformation($"No formulas with {varCount} variables or less", $"Keine Formeln mit {varCount} oder weniger Variablen gefunden");
            return;
        }
        menu.IsOpen = true;
    }

    /// <summary>
    /// The legend text identifies the series; it is matched against data configurations, then
    /// formula instances, then CSV data, and the first hit is popped out. No match does nothing.
    /// </summary>
    [RelayCommand]
    private void PopOutDataKonfig(IPlotContainer plotContainer)
    {
        var name = GetLegendTextFromPlottable(plotContainer.Plottable);

        var konfig = DataKonfigs.FirstOrDefault(x => x?.sName == name);
        if (konfig != null) RaisePopOutPressedEvent(konfig);
        else
        {
            var instance = FormulaInstances.FirstOrDefault(x => x?.Name == name);
            if (instance != null) RaisePopOutPressedEvent(instance);
            else
            {
                var csvData = CsvData.FirstOrDefault(x => x?.Name == name);
                if (csvData != null) RaisePopOutPressedEvent(csvData);
            }
        }
    }

    /// <summary>
    /// Several files can be picked; each one is read whole and added under its file name, and the
    /// plot is regenerated once after all files are added.
    /// </summary>
    [RelayCommand]
    private async Task ImportCsvFile()
    {
        try
        {
            System.Windows.Forms.OpenFileDialog openFileDialog = new()
            {
                Filter = "csv File(.csv)|*.csv",
                Multiselect = true,
            };

            // OK, Yes and Continue all count as acceptance; any other result counts as a cancel.
            if (openFileDialog.ShowDialog() is System.Windows.Forms.DialogResult.OK or System.Windows.Forms.DialogResult.Yes or System.Windows.Forms.DialogResult.Continue)
            {
                foreach (var filename in openFileDialog.FileNames)
                {
                    string? content = await File.ReadAllTextAsync(filename);
                    if (content == null) continue;
                    AddData(new CsvImportData(content, NotificationService, "", "", Path.GetFileName(filename)), false);
                }
            }
            else
            {
                ShowGenericInformation("CSV-import cancelled", "CSV-import abgebrochen");
                return;
            }
            await RegeneratePlot(true, false);
        }
        catch (Exception ex) { ShowGenericError(ex.Message, ex.Message); }
    }
    #endregion
    #endregion

    #region ScottPlot

    /// <summary>
    /// Ignored while a picker is open. Otherwise a new picker is created on the current
    /// DateFrom/DateTo, taking over the previous picker's colours so its look stays the same.
    /// </summary>
    protected override void OpenTimeSpanPicker()
    {
        if (TimeSpanPickerIsOpen) return;
        base.OpenTimeSpanPicker();
        var backGround = TimeSpanPicker.BackgroundColor;
        var borderColor = TimeSpanPicker.BorderColor;
        var textColor = TimeSpanPicker.TextColor;
        var shadowColor = TimeSpanPicker.ShadowColor;
        TimeSpanPicker = new TimeSpanPickerViewModel(DateFrom, DateTo, LanguageProvider)
        {
            CultureInfo = CultureInfo.CurrentCulture,
            BackgroundColor = backGround,
            BorderColor = borderColor,
            TextColor = textColor,
            ShadowColor = shadowColor
        };
        // These handlers detach themselves on confirm or cancel, so each picker instance is
        // subscribed only while it is open.
        TimeSpanPicker.InputConfirmed += TimeSpanPicker_InputConfirmed;
        TimeSpanPicker.InputCancelled += TimeSpanPicker_InputCancelled;
        TimeSpanPickerIsOpen = true;
    }

    /// <summary>
    /// Saves each series that has a legend to its own CSV file, with one save dialog per series,
    /// and returns the number of files written.
    /// </summary>
    public async Task<int> ExportToCSV()
    {
        int count = 0;

        List<IPlotContainer> plots = [];
        plots.AddRange(SignalPlots);
        plots.AddRange(BarPlots);
        plots.AddRange(StackedLinePlots);
        plots.AddRange(ScatterPlots);

        foreach (var plot in plots)
        {
            // Only plottables with legend text are exported, since the legend text becomes the
            // default file name.
            if (plot?.Plottable is not IHasLegendText plotWLegend) continue;
            if (plot.Ys == null || plot.Xs == null)
            {
                ShowGenericInformation($"{plotWLegend.LegendText} has no valid values", $"{plotWLegend.LegendText} hat keine sinnvollen Werte");
                continue;
            }

            var dateAxisList = new List<(string, double)>();
            var valueAxisList = new List<(double, double)>();

            // With custom X data the raw X values are written. Otherwise X is read as an OLE
            // Automation date and written as "yyyy-MM-dd HH:mm:ss".
            if (HasCustomXData)
            {
                for (int i = 0; i < plot.Xs.Length; i++) valueAxisList.Add((plot.Xs![i], plot.Ys![i]));
            }
            else
            {
                for (int i = 0; i < plot.Xs.Length; i++) dateAxisList.Add((DateTime.FromOADate(plot.Xs![i]).ToString("yyyy-MM-dd HH:mm:ss"), plot.Ys![i]));
            }

            System.Windows.Forms.SaveFileDialog saveFileDialog = new()
            {
                Filter = "CSV file (*.csv)|*.csv",
                Title = "Save CSV File",
                FileName = plotWLegend.LegendText
            };

            if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                var filePath = saveFileDialog.FileName;
                // A new token source is made for each file so the busy message's cancel button
                // stops only the current save.
                _TokenSource = new CancellationTokenSource();
                var busyMessage = new BusyMessage(true, "Exporting to csv", false, "");
                busyMessage.SetCancellable(_TokenSource.Cancel);
                _Messenger.Send(busyMessage);
                if (HasCustomXData) await Task.Run(async () => await FileHandler.SaveToCsv(valueAxisList, filePath, _TokenSource.Token, plot.Bez), _TokenSource.Token);
                else await Task.Run(async () => await FileHandler.SaveToCsv(dateAxisList, filePath, _TokenSource.Token, plot.Bez), _TokenSource.Token);
                _TokenSource.Dispose();
                _Messenger.Send(new BusyMessage(false, "Exporting to csv"));
                count++;
            }
        }
        return count;
    }

    /// <summary>
    /// Only bitmap images can go to the clipboard; any other image source is ignored.
    /// </summary>
    private static void Screenshot_Snapped(object? sender, FunctionEventArgs<ImageSource> e)
    {
        if (e.Info is not BitmapSource bitmapSource) return;
        Clipboard.SetImage(bitmapSource);
    }

    /// <summary>
    /// Only a WpfPlot can be opened through the WPF plot menu; other controls are ignored.
    /// </summary>
    protected override void OpenInNewWindow()
    {
        if (PlotControl is not WpfPlot wpfPlot) return;
        new WpfPlotMenu(wpfPlot!).OpenInNewWindow(PlotControl.Plot);
    }

    /// <summary>
    /// Hit-tests a control position against the legend box of the last render, using the legend
    /// margin plus the render padding as the box origin. On a hit, relativeStartingPos gets the
    /// offset from that origin.
    /// </summary>
    private bool IsMouseOverLegend(System.Windows.Point position, out System.Windows.Point? relativeStartingPos)
    {
        Legend? legend = PlotControl.Plot.Legend;
        PixelRect bounds = legend.LastRenderSize.ToPixelRect();
        relativeStartingPos = null;

        switch (legend.Alignment)
        {
            // Upper left: the box spans from (x, y) to (x + width, y + height) in control pixels.
            case Alignment.UpperLeft:
                {
                    float x = legend.Margin.Left + PlotControl.Plot.LastRender.Padding.Left;
                    float y = legend.Margin.Top + PlotControl.Plot.LastRender.Padding.Top;
                    if (position.X > x && position.X < x + bounds.Width && position.Y > y && position.Y < y + bounds.Height)
                    {
                        relativeStartingPos = new System.Windows.Point((position.X - x), (position.Y - y));
                        return true;
                    }
                    break;
                }
            case Alignment.UpperRight:
                {
                    float x = legend.Margin.Right + PlotControl.Plot.LastRender.Padding.Right;
                    float y = legend.Margin.Top + PlotControl.Plot.LastRender.Padding.Top;

                    if (position.X < x && position.X > x + bounds.Width && position.Y > y && position.Y < y + bounds.Height)
                    {
                        relativeStartingPos = new System.Windows.Point((position.X - x), (position.Y - y));
                        return true;
                    }
                    break;
                }
            case Alignment.LowerLeft:
                {
                    float x = legend.Margin.Left + PlotControl.Plot.LastRender.Padding.Left;
                    float y = legend.Margin.Bottom + PlotControl.Plot.LastRender.Padding.Bottom;

                    if (position.X > x && position.X < x + bounds.Width && position.Y < y && position.Y > y + bounds.Height)
                    {
                        relativeStartingPos = new System.Windows.Point((position.X - x), (position.Y - y));
                        return true;
                    }
                    break;
                }
            case Alignment.LowerRight:
                {
                    float x = legend.Margin.Right + PlotControl.Plot.LastRender.Padding.Right;
                    float y = legend.Margin.Bottom + PlotControl.Plot.LastRender.Padding.Bottom;

                    if (position.X < x && position.X > x + bounds.Width && position.Y < y && position.Y > y + bounds.Height)
                    {
                        relativeStartingPos = new System.Windows.Point((position.X - x), (position.Y - y));
                        return true;
                    }
                    break;
                }
        }
        return false;
    }

    /// <summary>
    /// Hides the visible markers and crosshairs, renders and copies the image, then shows only
    /// those that were visible before, so the clipboard image contains no temporary cursor lines.
    /// </summary>
    protected override void CopyToClipboard()
    {
        //remove temporary line while exporting
        var markers = PlotControl.Plot.GetPlottables<Marker>().Where(x => x.IsVisible).ToList();
        var crosshairs = PlotControl.Plot.GetPlottables<Crosshair>().Where(x => x.IsVisible).ToList();

        foreach (var marker in markers) marker.IsVisible = false;
        foreach (var crosshair in crosshairs) crosshair.IsVisible = false;
        PlotControl.Refresh();
        WpfPlotMenu.CopyImageToClipboard(PlotControl.Plot);

        foreach (var marker in markers) marker.IsVisible = true;
        foreach (var crosshair in crosshairs) crosshair.IsVisible = true;
        PlotControl.Refresh();
    }

    /// <summary>
    /// Turns a control position into a legend alignment plus margin: the quadrant of the data area
    /// picks the corner, and the margin is capped at half the data area. Example: with an 800x400
    /// data area and a padding-adjusted point of (600, 300), 600 ≥ 400 and 300 ≥ 200 give
    /// LowerRight, and the margin ends up as (400, 200).
    /// </summary>
    private void SetLegendPositionToPosition(System.Windows.Point position)
    {
        var legend = PlotControl.Plot.Legend;
        var lastRender = PlotControl.Plot.LastRender;

        var xPos = (float)position.X - lastRender.Padding.Left;
        var yPos = (float)position.Y - lastRender.Padding.Top;

        //Set position to upper left when it goes beyond the left- and upper borders
        xPos = Math.Max(0, xPos);
        yPos = Math.Max(0, yPos);

        // Position relative to the data area, with negatives clamped to zero, is taken as the
        // first guess for the margin.
        PixelPadding adjustedMargin = new(xPos - 0, yPos - 0);

        PixelRect dataRect = lastRender.Layout.DataRect;

        // Determine the horizontal alignment
        if (adjustedMargin.Left >= dataRect.Width / 2)
        {
            // Determine the vertical alignment
            if (adjustedMargin.Top >= dataRect.Height / 2)
            {
                //lower right
                adjustedMargin = new(adjustedMargin.Left, adjustedMargin.Top - (adjustedMargin.Top - dataRect.Height / 2));
                legend.Alignment = Alignment.LowerRight;
            }
            else
            {
                //upper right
                legend.Alignment = Alignment.UpperRight;
            }
            // For both right alignments the left margin ends up as exactly half the data width.
            adjustedMargin = new(adjustedMargin.Left - (adjustedMargin.Left - dataRect.Width / 2), adjustedMargin.Top);
        }
        else// Determine the vertical alignment
        {
            // For the lower-left case the top margin is capped at half the data height, the same
            // as for lower right.
            if (PlotControl.Plot.LastRender.Layout.DataRect.Height / 2 <= adjustedMargin.Top)
            {
                //lower left
                adjustedMargin = new(adjustedMargin.Left, adjustedMargin.Top - (adjustedMargin.Top - dataRect.Height / 2));
                legend.Alignment = Alignment.LowerLeft;
            }
            else
            {
                //upper left
                legend.Alignment = Alignment.UpperLeft;
            }
        }

        legend.Margin = adjustedMargin;
    }

    #region Override Subscribers
    /// <summary>
    /// Detaches the same seven handlers that RegisterPlotEvents attaches; calls must stay paired so
    /// a control never gets duplicate handlers.
    /// </summary>
    public override void UnregisterPlotEvents(IPlotControl plotControl)
    {
        if (plotControl is not WpfPlot wpfPlot) return;
        wpfPlot.MouseDown -= WpfPlot_MouseDown;
        wpfPlot.MouseUp -= WpfPlot_MouseUp;
        wpfPlot.MouseMove -= WpfPlot_MouseMove;
        wpfPlot.MouseLeave -= WpfPlot_MouseLeave;
        wpfPlot.MouseRightButtonDown -= WpfPlot_MouseRightButtonDown;
        wpfPlot.MouseDoubleClick -= WpfPlot_MouseDoubleClick;
        wpfPlot.PreviewMouseWheel -= WpfPlot_PreviewMouseWheel;
    }


    /// <summary>
    /// Non-WPF plot controls are ignored, since the handlers rely on WPF mouse events.
    /// </summary>
    public override void RegisterPlotEvents(IPlotControl plotControl)
    {
        if (plotControl is not WpfPlot wpfPlot) return;
        wpfPlot.MouseDown += WpfPlot_MouseDown;
        wpfPlot.MouseUp += WpfPlot_MouseUp;
        wpfPlot.MouseMove += WpfPlot_MouseMove;
        wpfPlot.MouseLeave += WpfPlot_MouseLeave;
        wpfPlot.MouseRightButtonDown += WpfPlot_MouseRightButtonDown;
        wpfPlot.MouseDoubleClick += WpfPlot_MouseDoubleClick;
        wpfPlot.PreviewMouseWheel += WpfPlot_PreviewMouseWheel;
    }

    /// <summary>
    /// The old colour is returned to the shared ColorProvider before the popup colour is applied,
    /// so other series can use it again.
    /// </summary>
    public void UpdateSignalColorFromPopup()
    {
        if (CurrentColorSelectedContainer == null) return;
        ColorProvider.GetInstance().SetColorToAvailable(this, CurrentColorSelectedContainer.Color);
        CurrentColorSelectedContainer.Color = System.Drawing.Color.FromArgb(SelectedBrush.Color.A, SelectedBrush.Color.R, SelectedBrush.Color.G, SelectedBrush.Color.B);
    }
    #endregion

    #region Handlers
    /// <summary>
    /// While a line is being dragged the cursor is kept, so the drag cursor stays when the mouse
    /// briefly leaves the control.
    /// </summary>
    private void WpfPlot_MouseLeave(object? sender, MouseEventArgs e)
    {
        if (_PlottableBeingDragged == null) Cursor = Cursors.Arrow;
    }

    /// <summary>
    /// Ends every drag gesture: a right-drag span, if any, becomes the new X range and is then
    /// removed. The input processor, which may have been disabled for a line drag, is switched back
    /// on.
    /// </summary>
    private void WpfPlot_MouseUp(object? sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        _FirstRightClickPosition = null;
        if (_HorizontalSpan != null)
        {
            PlotControl.Plot.Axes.SetLimitsX(_HorizontalSpan.Left, _HorizontalSpan.Right);
            PlotControl.Plot.Remove(_HorizontalSpan);
            _HorizontalSpan = null;
        }
        Cursor = Cursors.Arrow;
        PlotControl.UserInputProcessor.Enable();
        _PlottableBeingDragged = null;
        RefreshPlot(true);
    }

    /// <summary>
    /// Keeps LineYValue as it was at click time, since MouseMove keeps overwriting it. Also records
    /// the start point of a right-drag in axis coordinates; positions are multiplied by
    /// DisplayScale to get pixels from WPF units.
    /// </summary>
    private void WpfPlot_MouseRightButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        if (PlotControl is not ScottPlot.WPF.WpfPlot wpfPlot) return;
        _UsableYValueString = LineYValue;
        var pos = e.GetPosition(wpfPlot);
        var coordinates = PlotControl.Plot.GetCoordinates(
           (float)pos.X * PlotControl.DisplayScale,
           (float)pos.Y * PlotControl.DisplayScale,
           PlotControl.Plot.Axes.Bottom, PlotControl.Plot.Axes.Left
           );
        _FirstRightClickPosition = coordinates;
    }
    /// <summary>
    /// The input processor is off while the auto-scale and refresh run, then switched back on.
    /// </summary>
    private void WpfPlot_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        //Prevent auto scale on accidental normal mouse down
        if (e.RightButton == MouseButtonState.Pressed) return;
        PlotControl.UserInputProcessor.Disable();
        AutoScalePlot();
        RefreshPlot(true);
        PlotControl.UserInputProcessor.Enable();
    }

    /// <summary>
    /// Picks the first horizontal line within one thirtieth of the left axis Height of the click's
    /// Y value as the drag target. Example: Height 300 gives a tolerance of 10 Y units.
    /// </summary>
    private void WpfPlot_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        if (PlotControl is not ScottPlot.WPF.WpfPlot wpfPlot) return;
        var pos = e.GetPosition(wpfPlot);
        var coordinates = PlotControl.Plot.GetCoordinates((float)pos.X * PlotControl.DisplayScale, (float)pos.Y * PlotControl.DisplayScale);

        if (Lines.IsNullOrEmpty()) { PlotControl.UserInputProcessor.Enable(); SetMenuDefault(); }
        else
        {
            foreach (var line in Lines)
            {
                if (Math.Abs(coordinates.Y - line.Y) <= PlotControl.Plot.Axes.Left.Height / 30f)
                {
                    _PlottableBeingDragged = line;
                    break;
                }
                // A line that misses resets the target, so after the loop it is either the first
                // matching line or null.
                _PlottableBeingDragged = null;
            }
        }

        if (e.LeftButton == MouseButtonState.Pressed)
        {
            // While a line is dragged, built-in panning is disabled so only the line moves.
            if (_PlottableBeingDragged != null) { PlotControl.UserInputProcessor.Disable(); return; }

            // Searches signal and scatter containers whose plottable is a SignalXY for the nearest
            // point within 40 pixels. The container with the smallest coordinate distance becomes
            // the selected data configuration.
            IPlotContainer? closestSignalPlotContainer = null;
            double? closestSignalDistance = null;

            List<IPlotContainer> closestSignalSearchContainer = [];
            closestSignalSearchContainer.AddRange(SignalPlots);
            closestSignalSearchContainer.AddRange(ScatterPlots);

            foreach (var container in closestSignalSearchContainer)
            {
                if (container.Plottable is not SignalXY signalXY) continue;
                if (closestSignalPlotContainer == null || closestSignalDistance == null)
                {
                    var newNearest = signalXY!.Data.GetNearest(coordinates, PlotControl.Plot.LastRender, 40);
                    // IsReal is false when no point lies within the search radius, so that series
                    // is skipped.
                    if (!newNearest.IsReal) continue;
                    closestSignalDistance = newNearest.Coordinates.Distance(coordinates);
                    closestSignalPlotContainer = container;
                }
                else
                {
                    var newNearest = signalXY!.Data.GetNearest(coordinates, PlotControl.Plot.LastRender, 40);
                    if (!newNearest.IsReal) continue;
                    double distance = newNearest.Coordinates.Distance(coordinates);
                    if (distance < closestSignalDistance)
                    {
                        closestSignalDistance = distance;
                        closestSignalPlotContainer = container;
                    }
                }
            }

            if (closestSignalPlotContainer?.Plottable is IHasLegendText plottable) SelectedDataKonfig(plottable.LegendText);
        }
        // A right click on a line opens the line-edit menu; anywhere else the default menu is
        // shown.
        if (e.RightButton == MouseButtonState.Pressed)
        {
            if (_PlottableBeingDragged is HorizontalLine line) SetMenuToHorizontalLineEdit(line);
            else SetMenuDefault();
        }
    }

    /// <summary>
    /// Zoom factors above 1 zoom in and below 1 zoom out, anchored at the mouse. The Y factor is 1
    /// unless free interaction is on, so in restricted mode only the X axis zooms.
    /// </summary>
    private void WpfPlot_PreviewMouseWheel(object sender, System.Windows.Input.MouseWheelEventArgs e)
    {
        if (PlotControl is not ScottPlot.WPF.WpfPlot wpfPlot) return;
        var mousePosition = e.MouseDevice.GetPosition(wpfPlot);
        if (e.Delta > 0) PlotControl.Plot.Axes.Zoom(
                new(mousePosition.X, mousePosition.Y),
                1.1,
                FreeInteractionActive ? 1.1 : 1
                );
        else PlotControl.Plot.Axes.Zoom(
                new(mousePosition.X, mousePosition.Y),
                0.9,
                FreeInteractionActive ? 0.9 : 1
                );
        RefreshPlot(false);
        // Marking the preview event as handled stops the wheel event from being handled again
        // further on.
        e.Handled = true;
    }

    /// <summary>
    /// Keeps LineYValue and the custom mouse-move event up to date, continues a right-drag pan, and
    /// sets the cursor. With no line being dragged, it shows SizeNS near a line using the same
    /// tolerance as MouseDown; with a line being dragged and the left button held, it moves the
    /// line.
    /// </summary>
    private void WpfPlot_MouseMove(object? sender, System.Windows.Input.MouseEventArgs e)
    {
        if (PlotControl is not ScottPlot.WPF.WpfPlot wpfPlot) return;
        var pos = e.GetPosition(wpfPlot);
        Coordinates coordinates = PlotControl.Plot.GetCoordinates(
            (float)pos.X * PlotControl.DisplayScale,
            (float)pos.Y * PlotControl.DisplayScale,
            PlotControl.Plot.Axes.Bottom, PlotControl.Plot.Axes.Left
            );
        LineYValue = coordinates.Y.ToString(CultureInfo.CurrentCulture);
        RaiseCustomMouseMoveEvent(coordinates);
        if (e.RightButton == MouseButtonState.Pressed) HandleRightClickPan(coordinates);
        if (IsMouseOverLegend(pos, out System.Windows.Point? relativeLegendPoint)) Cursor = Cursors.No; else Cursor = Cursors.Arrow;

        // Without lines there is nothing to hover or drag, so the legend-based cursor set above
        // stays.
        if (Lines.IsNullOrEmpty()) return;
        if (_PlottableBeingDragged == null)
        {
            foreach (var line in Lines)
            {
                if (Math.Abs(coordinates.Y - line.Y) <= PlotControl.Plot.Axes.Left.Height / 30f)
                {
                    Cursor = Cursors.SizeNS;
                    return;
                }
                else Cursor = Cursors.Arrow;
            }
        }
        else
        {
            if (e.LeftButton == MouseButtonState.Pressed) HandleLineMoving(coordinates);
        }
    }
    #endregion

    #region TimeSpanPickerEvents
    /// <summary>
    /// Detaching on cancel keeps this picker from reaching the view model after a new picker
    /// replaces it.
    /// </summary>
    private void TimeSpanPicker_InputCancelled(object? sender, EventArgs e)
    {
        TimeSpanPicker.InputConfirmed -= TimeSpanPicker_InputConfirmed;
        TimeSpanPicker.InputCancelled -= TimeSpanPicker_InputCancelled;
        TimeSpanPickerIsOpen = false;
    }

    /// <summary>
    /// The dates are applied even for save-only confirmations; only the plot regeneration is
    /// skipped in that case.
    /// </summary>
    private async void TimeSpanPicker_InputConfirmed(object sender, TimeSpanConfirmedEventArgs e)
    {
        TimeSpanPicker.InputConfirmed -= TimeSpanPicker_InputConfirmed;
        TimeSpanPicker.InputCancelled -= TimeSpanPicker_InputCancelled;

        DateFrom = e.FromDate;
        DateTo = e.ToDate;
        TimeSpanPickerIsOpen = false;

        if (e.IsSaveOnly) { ShowGenericSuccess("New timespan saved", "Neue Zeitspanne gespeichert"); return; }

        await RegeneratePlot(false, true);
        ShowGenericSuccess("New timespan applied", "Neue Zeitspanne angewandt");
    }
    #endregion
    #endregion

    #region GenericUi

    /// <summary>
    /// Also resets the colour selection, so the next colour popup starts from the series colour set
    /// by SelectColor.
    /// </summary>
    protected override void CloseAllPopups()
    {
        base.CloseAllPopups();
        SelectedBrush = Brushes.White;
    }
    #endregion
}
