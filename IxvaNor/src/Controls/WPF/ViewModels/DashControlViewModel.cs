/*
 * Lays dashboard elements out on a WPF Grid of fixed 100-pixel cells inside a scroll viewer, fills
 * the empty cells with dark drop-target borders, and rebuilds that layout whenever elements are
 * added, removed, resized or loaded. RegenerateColumnsAndRows sizes the grid from the elements'
 * extents and sets Rows and Columns. Regenerating then clears the grid, places the elements and
 * fills the free cells with borders. Dropping an element converts a pixel point to a cell. If the
 * drop fails, the element that RemoveElement stored as the one being dragged is put back. The
 * class also saves the dashboard as compressed JSON over the websocket and runs a guided feature
 * tour.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using MahApps.Metro.IconPacks;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Win32;
using OneOf;
using ScottPlot;
using ScottPlot.Palettes;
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
using IxvaNor.Library.Utilites;
using IxvaNor.Library.Utilites.Converter;
using IxvaNor.Library.ViewModels.Base;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using ThinkSharp.FeatureTouring.Models;
using ThinkSharp.FeatureTouring.Navigation;

namespace IxvaNor.Controls.WPF.ViewModels;

public partial class DashControlViewModel : DashControlViewModelBase
{
	/// <summary>
	/// Its children are fully rebuilt on every regeneration, so anything added to it from outside
	/// is lost on the next rebuild.
	/// </summary>
	[ObservableProperty]
	private Grid _ColumnRowGrid = new();

	[ObservableProperty]
	private ScrollViewer _ColumnRowScrollViewer = new();

	/// <summary>
	/// Holds the last height passed explicitly to RegenerateColumnsAndRows, so later calls without
	/// a height (such as after a resize) keep that minimum. It starts at zero.
	/// </summary>
	private int _LastHeight = 0;

	/// <summary>
	/// Built by InitNavigation and reset to null when the tour navigator closes.
	/// </summary>
	private Tour? _FeatureTour = null;
	public IFeatureTourNavigator TourNavigator { get; set; } = FeatureTour.GetNavigator();

	public DashControlViewModel(IMessenger messenger, ILanguageProvider languageProvider, INotificationManagerService? notificationService, clsCacheBase cache, IWebsocketSender sender, IDashboardElementFactory dashboardElementFactory, bool readOnly = false) : base(messenger, languageProvider, notificationService, cache, sender, dashboardElementFactory, readOnly)
	{
		ColumnRowGrid.Background = Brushes.Transparent;
		ColumnRowScrollViewer.Content = ColumnRowGrid;
		ColumnRowScrollViewer.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
		ColumnRowScrollViewer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto;

		// The grid is still empty at this point, so listeners receive an initial refresh before
		// any elements are placed.
		RaiseRefreshedEvent();
	}

	public override void InitializeFromData(DiagramData data)
	{
		// The loop below wires up every element present in DashboardElements after the base
		// initialization has run.
		base.InitializeFromData(data);

		foreach (var element in DashboardElements)
		{
			if (element is null)
				continue;

			// The Resized subscription makes any later size change regenerate the grid.
			element.Resized += DashboardElement_Resized;

			// Read-only dashboards get no context menu, so they offer neither properties nor
			// delete.
			if (!ReadOnly)
				if (element is UserControl userControl)
					userControl.ContextMenu = CreateDashboardElementContextMenu(element);
		}

		UpdateCursorForElements(IsEditMode);
	}

	protected override void IsEditModeChanged(bool value)
	{
		UpdateCursorForElements(value);
		UpdateBorderVisibility(value);
	}

	public async Task AddDashboardElement(IDashboardElement dashboardElement, Point position)
	{
		// The position has to be validated first. If it does not fit, this returns without adding
		// the given element; TrySetPositionForElement may already have restored the previously
		// dragged element.
		var successful = await TrySetPositionForElement(dashboardElement, position);
		if (!successful)
			return;

		await AddDashboardElement(dashboardElement);
	}

	public async Task AddDashboardElement(IDashboardElement? dashboardElement)
	{
		// A null argument falls back to the element that RemoveElement stored while it was being
		// dragged.
		if (dashboardElement is null)
			dashboardElement = _DashboardElementBeingDragged;

		if (dashboardElement is null)
			return;

		// Unsubscribing first keeps the handler attached only once when an element is removed and
		// then added again.
		dashboardElement.Resized -= DashboardElement_Resized;
		dashboardElement.Resized += DashboardElement_Resized;

		if (dashboardElement is UserControl userControl)
			if (!ReadOnly)
				userControl.ContextMenu = CreateDashboardElementContextMenu(dashboardElement);

		DashboardElements.Add(dashboardElement);

		// Regenerating places elements in the current Rows and Columns without recomputing the
		// grid size.
		await Regenerating();

		UpdateCursorForElements(IsEditMode);
	}

	protected override async void DashboardElement_Resized(object? sender, ResizeDashboardElementEventArgs e)
	{
		// The handler is async void, so callers cannot await the regeneration that follows.
		base.DashboardElement_Resized(sender, e);

		// Passing no height makes the regeneration fall back to _LastHeight.
		await RegenerateColumnsAndRows(null);
	}

	/// <summary>
	/// Adds a dark Border to every cell in Rows by Columns that is not in occupiedCells. The
	/// borders are visible only in edit mode and act as drop targets that light up on DragEnter.
	/// </summary>
	public void InsertBorderElements(HashSet<(int row, int column)> occupiedCells)
	{
		var darkBrush = (Brush?)new BrushConverter().ConvertFrom("#131519");

		// If the color conversion yields null, no borders are added at all.
		if (darkBrush is null)
			return;

		for (var row = 0; row < Rows; row++)
		{
			for (var column = 0; column < Columns; column++)
			{
				if (occupiedCells.Contains((row, column)))
					continue;

				var border = new Border()
				{
					Background = darkBrush
				};

				border.DragEnter += HighlightBorder;
				border.Visibility = IsEditMode ? Visibility.Visible
												: Visibility.Collapsed;

				Grid.SetRow(border, row);
				Grid.SetColumn(border, column);

				ColumnRowGrid.Children.Add(border);
			}
		}
	}

	/// <summary>
	/// Dims every border in the grid to 0.6 opacity, then raises the entered one to 0.9, so only
	/// one cell looks active at a time.
	/// </summary>
	public void HighlightBorder(object sender, System.Windows.DragEventArgs e)
	{
		if (sender is not Border enterBorder)
			return;

		foreach (var child in ColumnRowGrid.Children)
		{
			if (child is not Border border)
				continue;

			border.Opacity = 0.6;
		}

		enterBorder.Opacity = 0.9;
	}

	/// <summary>
	/// Places each UserControl element at its position with its width and height as spans, and
	/// returns every cell it covers. For example, an element at row 1, column 2 with width 2 and
	/// height 1 marks the cells (1,2) and (1,3).
	/// </summary>
	public HashSet<(int row, int column)> InsertDashboardElements()
	{
		var occupiedCells = new HashSet<(int row, int column)>();
		var removeFromDashboardElements = new List<IDashboardElement>();

		foreach (var element in DashboardElements)
		{
			// Elements that already have a parent are collected and removed from DashboardElements
			// after the loop, because changing the collection inside foreach would throw.
			if (element.HasParent())
			{
				removeFromDashboardElements.Add(element);
				continue;
			}

			if (element is not UserControl userControl)
				continue;

			var row = element.VerticalPosition;
			var column = element.HorizontalPosition;
			var rowSpan = element.ElementHeight;
			var columnSpan = element.ElementWidth;

			// An element with a zero span is reported and skipped, but it stays in
			// DashboardElements.
			if (rowSpan == 0 || columnSpan == 0)
			{
				var elementType = new DashboardElementTypeToStringConverter().Convert(element, typeof(string), "", System.Globalization.CultureInfo.CurrentCulture);
				
				if (AppSettings.Language == AppLanguage.English)
					NotificationService?.ShowError("", $"Not able to add {elementType} to the dashboard (False saved width/height)", TextNotificationArgs.Headerless);
				else
					NotificationService?.ShowError("", $"Nicht möglich {elementType} dem Dashboard hinzuzufügen (Falsch abgespeicherte Breite/Höhe)", TextNotificationArgs.Headerless);

				continue;
			}

			Grid.SetRow(userControl, row);
			Grid.SetRowSpan(userControl, rowSpan);
			Grid.SetColumn(userControl, column);
			Grid.SetColumnSpan(userControl, columnSpan);

			ColumnRowGrid.Children.Add(userControl);

			for (var r = row; r < row + rowSpan; r++)
			{
				for (var c = column; c < column + columnSpan; c++)
					occupiedCells.Add((r, c));
			}
		}

		removeFromDashboardElements.ForEach(x => DashboardElements.Remove(x));

		return occupiedCells;
	}

	/// <summary>
	/// Maps a pixel point to a cell by dividing by 100 and truncating. For example, (250, 130)
	/// gives row 1, column 2. The element's position is changed only when it fits. The
	/// dragged-element field is cleared on both paths.
	/// </summary>
	private async Task<bool> TrySetPositionForElement(IDashboardElement dashboardElement, Point position)
	{
		var visualX = position.X;
		var visualY = position.Y;

		var row = (int)(visualY / 100);
		var column = (int)(visualX / 100);

		var dashboardElementDoesntFit = !CheckIfDashboardFits(dashboardElement, row, column);

		if (dashboardElementDoesntFit)
		{
			var message = "No space for this element here!";
			if (AppSettings.Language == AppLanguage.Deutsch)
				message = "Hier ist kein Platz für dieses Element";

			if (AppSettings.ShowInfoNotifications)
				NotificationService?.ShowInformation("", message, TextNotificationArgs.Headerless);

			// On failure, the element removed at drag start still holds its old position, so
			// adding it back returns it to where it was.
			if (_DashboardElementBeingDragged is not null)
				await AddDashboardElement(_DashboardElementBeingDragged);

			_DashboardElementBeingDragged = null;

			return false;
		}

		dashboardElement.VerticalPosition = row;
		dashboardElement.HorizontalPosition = column;

		_DashboardElementBeingDragged = null;

		return true;
	}

	/// <summary>
	/// Sets the cursor and edit flag for each element. Elements that are not UserControls are
	/// skipped entirely, so their IsEditMode is not updated here.
	/// </summary>
	private void UpdateCursorForElements(bool isEditMode)
	{
		foreach (var element in DashboardElements)
		{
			if (element is not UserControl userControl)
				continue;

			if (isEditMode)
				userControl.Cursor = Cursors.SizeAll;
			else
				userControl.Cursor = Cursors.Arrow;

			element.IsEditMode = isEditMode;
		}
	}

	private void UpdateBorderVisibility(bool isEditMode)
	{
		// Only Border children are toggled; the filler borders are visible only in edit mode.
		Visibility edit = isEditMode ? Visibility.Visible : Visibility.Collapsed;

		foreach (var element in ColumnRowGrid.Children)
		{
			if (element is not Border border)
				continue;

			border.Visibility = edit;
		}
	}

	/// <summary>
	/// Sizes the grid in pixels and then converts to whole cells. The width starts at 400 (four
	/// columns) and the height at height or _LastHeight. Each element's right and bottom edge can
	/// raise these. For example, an element at column 3 with width 2 reaches 500 pixels, so there
	/// are 5 columns. Integer division truncates, so a height of 350 gives 3 rows.
	/// </summary>
	public async Task RegenerateColumnsAndRows(Grid? dragPreviewGrid, int? height = null)
	{
		var borderSize = 100;
		var minWidth = 400;
		var minHeight = height ??_LastHeight;

		if (height is not null)
			_LastHeight = height.Value;

		foreach (var element in DashboardElements)
		{
			var furthestRightPosition = element.HorizontalPosition * borderSize + element.ElementWidth * borderSize;
			
			if (furthestRightPosition > minWidth)
				minWidth = furthestRightPosition;

			var furthestBottomPosition = element.VerticalPosition * borderSize + element.ElementHeight * borderSize;

			if (furthestBottomPosition > minHeight)
				minHeight = furthestBottomPosition;
		}

		// A drag preview grid is measured from its Left and Top margin plus each previewed
		// element's span, so the grid grows to make room for a drop beyond the current edge.
		if (dragPreviewGrid is not null)
		{
			foreach (var previewElement in dragPreviewGrid.Children)
			{
				if (previewElement is not IDashboardElement dashboardElement)
					continue;

				var furthestRightPosition = (int)(dragPreviewGrid.Margin.Left + dashboardElement.ElementWidth * borderSize);

				if (furthestRightPosition > minWidth)
					minWidth = furthestRightPosition;

				var furthestBottomPosition = (int)(dragPreviewGrid.Margin.Top + dashboardElement.ElementHeight * borderSize);

				if (furthestBottomPosition > minHeight)
					minHeight = furthestBottomPosition;
			}
		}

		var fittingHorizontally = minWidth / borderSize;
		var fittingVertically = minHeight / borderSize;

		// The definitions must be built and Rows and Columns set before Regenerating, because
		// InsertBorderElements reads Rows and Columns to place the borders.
		AddGridColumnsAndRows(fittingVertically, fittingHorizontally);

		Rows = fittingVertically;
		Columns = fittingHorizontally;

		await Regenerating();
	}

	/// <summary>
	/// Clears the grid's children and definitions and rebuilds fixed 100-pixel rows and columns.
	/// Setting the explicit Width keeps the grid from stretching beyond its cells inside the scroll
	/// viewer.
	/// </summary>
	private void AddGridColumnsAndRows(int rows, int columns)
	{
		ColumnRowGrid.Children.Clear();
		ColumnRowGrid.ColumnDefinitions.Clear();
		ColumnRowGrid.RowDefinitions.Clear();

		for (var i = 0; i < rows; i++)
		{
			var row = new RowDefinition();
			row.Height = new GridLength(100);
			ColumnRowGrid.RowDefinitions.Add(row);
		}

		for (var i = 0; i < columns; i++)
		{
			var column = new ColumnDefinition();
			column.Width = new GridLength(100);
			ColumnRowGrid.ColumnDefinitions.Add(column);
		}

		ColumnRowGrid.Width = 100 * columns;
	}

	/// <summary>
	/// Acts only on a UserControl that is in DashboardElements. After cleanup it removes the
	/// element from the collection and the grid. It then remembers the element as the one being
	/// dragged, so a failed drop or AddDashboardElement(null) can put it back.
	/// </summary>
	public override async Task RemoveElement(IDashboardElement dashboardElement, bool regenerateAfter)
	{
		if (dashboardElement is not UserControl userControl ||
			!DashboardElements.Contains(dashboardElement))
			return;

		dashboardElement.Cleanup();
		DashboardElements.Remove(dashboardElement);
		ColumnRowGrid.Children.Remove(userControl);

		_DashboardElementBeingDragged = dashboardElement;

		// An open properties panel for the removed element is closed so it no longer points at an
		// element that is gone.
		if (dashboardElement == OpenedDashboardElement)
			CloseProperties();

		if (regenerateAfter)
			await Regenerating();
	}

	public override async Task Regenerating(bool showNotification = true)
	{
		// Elements are inserted before the borders so the borders fill only the cells the elements
		// leave free.
		ColumnRowGrid.Children.Clear();

		var occupiedCells = InsertDashboardElements();
		InsertBorderElements(occupiedCells);

		RaiseRefreshedEvent();

		await Task.CompletedTask;
	}

	[RelayCommand]
	protected void StartFeatureTour()
	{
		// InitNavigation has to run first; otherwise StartTour finds no tour and does nothing.
		InitNavigation();
		StartTour();
	}

	[RelayCommand]
	private async Task SaveSelfToDK()
	{
		// Serializes the dashboard to JSON, compresses it, and stores it under a name made of a
		// fixed prefix and the trimmed identifier. If a configuration with that name exists, it is
		// overwritten after confirmation; otherwise a new one is created. The finally block always
		// clears the identifier, ends the busy state and disposes the token source, including
		// after an early return.
		var dataToSave = DiagramData.InitializeData(this, _DashboardElementFactory);
		var identifier = IdentifierForDKSave.Trim();
		_TokenSource = new();

		var busyMessage = new BusyMessage(true, "Saving Configuration", false, "");
		// The busy message's cancel action cancels the token passed to the create request below.
		busyMessage.SetCancellable(_TokenSource.Cancel);
		Messenger.Send(busyMessage);

		try
		{
			// An empty identifier only shows an error, and the popup stays open.
			if (identifier.IsNullOrEmpty())
			{
				ShowGenericError("Input not valid", "Keine valide Eingabe");
				return;
			}

			var diagramDataJson = FileHandler.SaveToJson(dataToSave);

			var compressedJson = modWebsocket.CompressString(diagramDataJson);

			var sName = "xVV_Dashboard_" + identifier;

			var dkToCreate = new clsDataKonfig()
			{
				sName = sName,
				valuetyp = clsDataKonfig.DataKonfigTyp._String
			};

			// The search matches names exactly against the cached configurations. Any answer other
			// than First aborts the save without overwriting.
			foreach (var dk in Cache.NewDKCacheDictionary)
			{
				if (dk.Value.sName == sName)
				{
					var result = await ShowGenericYesNoCancel(
						"Dashboard already exists under this identifier. Do you want to overwrite?",
						"Dashboard exisiterts bereits mit diesem Namen. Wollen Sie überschreiben?");

					if (result != QuestionNotificationResult.First)
						return;

					Websocket?.PostDKToWebsocket(dkToCreate, compressedJson, "");

					ShowGenericInformation("Saved dashboard to a Datakonfig as " + identifier, 
						"Dashboard wurde als " + identifier + " in einer Datakonfig gespeichert");

					IdentifierInputPopUpOpen = false;
					return;
				}
			}

			// A new configuration carries the compressed JSON as LastValue and is sent as a
			// one-item list, serialized and compressed, in a create request.
			dkToCreate.LastValue = compressedJson;

			List<clsDataKonfig> dkToCreateAsList = new(1) { dkToCreate };

			string? dkAsString = modWebsocket.SerialiseAndCompress(dkToCreateAsList);

			Websocket?.SendSaveRequestAndWaitForAnswer(clsCacheBase.WebsocketMessageType.configsave_createdkscomp, 
				dkAsString, 
				_TokenSource.Token, 10, null, "v");

			ShowGenericInformation("Saved dashboard to a new Datakonfig as " + identifier,
						"Dashboard wurde als " + identifier + " in einer neuen Datakonfig gespeichert");
			IdentifierInputPopUpOpen = false;
		}
		finally
		{
			IdentifierForDKSave = "";
			Messenger.Send(new BusyMessage(false, "Saving Configuration", false, ""));
			_TokenSource.Dispose();
		}
	}

	/// <summary>
	/// Uses the same 100-pixel mapping as the drop logic. For example, (50, 420) looks up row 4,
	/// column 0.
	/// </summary>
	public IDashboardElement? CheckIfElementIsUnderPosition(Point position)
	{
		var visualX = position.X;
		var visualY = position.Y;

		var row = (int)(visualY / 100);
		var column = (int)(visualX / 100);

		return TryGetDashboardElementForRowColumn(row, column);
	}

	/// <summary>
	/// Builds a bare, transparent plot with no frame, grid, legend or axes and with user input
	/// disabled, so a small dashboard element shows only the data.
	/// </summary>
	public static WpfPlot CreatePlotForDashboardElements()
	{
		var plot = new WpfPlot();
		plot.Plot.Layout.Frameless(true);
		plot.Plot.HideGrid();
		plot.Plot.HideLegend();
		plot.Plot.HideAxesAndGrid();
		plot.Plot.DataBackground = new BackgroundStyle() { Color = ScottPlot.Colors.Transparent };
		plot.Plot.FigureBackground = new BackgroundStyle() { Color = ScottPlot.Colors.Transparent };
		plot.Plot.Add.Palette = new Microcharts();
		plot.UserInputProcessor.Disable();
		plot.UserInputProcessor.DoubleLeftClickBenchmark(false);

		return plot;
	}

	public static WpfPlot CreatePlotForSimpleDiagram()
	{
		var plot = new WpfPlot();
		ScottPlotViewModelBase.SetSimpleDiagramPlotStyle(plot);

		return plot;
	}

	/// <summary>
	/// Both menu items pass the element itself as the command parameter, so the commands know which
	/// element to open or delete.
	/// </summary>
	public ContextMenu CreateDashboardElementContextMenu(IDashboardElement dashboardElement)
	{
		var icon = new PackIconForkAwesome
		{
			Kind = PackIconForkAwesomeKind.EllipsisVertical,
			Margin = new Thickness(5, 0, -5, 0)
		};

		var contextMenu = new ContextMenu();
		var openProperties = new MenuItem
		{
			Header = LanguageProvider.VVproperties,
			Command = OpenPropertiesCommand,
			CommandParameter = dashboardElement
		};

		var removeElement = new MenuItem
		{
			Header = LanguageProvider.VVdelete06,
			Command = RemoveElementCommand,
			CommandParameter = dashboardElement,
			Icon = icon
		};

		contextMenu.Items.Add(openProperties);
		contextMenu.Items.Add(removeElement);

		return contextMenu;
	}

	/// <summary>
	/// Informational messages respect ShowInfoNotifications; the success and error helpers below
	/// show regardless of that setting. Any language other than English gets the German text.
	/// </summary>
	private void ShowGenericInformation(string english, string german)
	{
		if (!AppSettings.ShowInfoNotifications)
			return;

		if (AppSettings.Language == AppLanguage.English)
			NotificationService?.ShowInformation("", english, TextNotificationArgs.Headerless);
		else
			NotificationService?.ShowInformation("", german, TextNotificationArgs.Headerless);
	}

	private void ShowGenericSuccess(string english, string german)
	{
		if (AppSettings.Language == AppLanguage.English)
			NotificationService?.ShowSuccess("", english, TextNotificationArgs.Headerless);
		else
			NotificationService?.ShowSuccess("", german, TextNotificationArgs.Headerless);
	}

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

		return await ShowYesNoCancelAsync("", german, TextNotificationArgs.Headerless);
	}

	/// <summary>
	/// Without a notification service, the answer is Cancel, which callers treat as a refusal.
	/// WaitForSelection runs on the thread pool, so awaiting it does not block the calling thread.
	/// </summary>
	private Task<QuestionNotificationResult> ShowYesNoCancelAsync(string header, string message, NotificationArgs? args)
	{
		var notif = NotificationService?.ShowYesNoCancel(header, message, args);

		if (notif is null)
			return Task.FromResult(QuestionNotificationResult.Cancel);

		return Task.Run(notif.WaitForSelection);
	}

	/// <summary>
	/// Builds the tour steps in German or English. Each step's element id is prefixed with Title so
	/// it targets this dashboard's controls. The Step02 ShowNextButton flag takes IsEditMode as it
	/// is at build time, not as it later changes.
	/// </summary>
	private void InitNavigation()
	{
		_FeatureTour = new()
		{
			Name = Title + "Dashboard Tour",
			ShowNextButtonDefault = true,
		};

		if (AppSettings.Language == IxvaNor.Library.Models.Enums.AppLanguage.Deutsch)
		{
			_FeatureTour.Steps =
			[
				new(Title + "00Dash", "Dashboard" , new ContentImageViewModel()
				{
					Text = "Mit dem Dashboard kann sich ein beliebig großer Platz frei mit Elementen befüllt werden. Diese Elemente können auf den Bereich gezogen werden"
				}, Title + "Step00Dash")
				{
					ContentDataTemplateKey = "ImageTemplateAddDashElementsGif"
				},
				new(Title + "01Dash", "Datenreihen" , "Genau wie in dem Diagramm müssen die Datenreihen auf die einzelnen Elemenete gezogen werden um sie diesen hinzuzufügen", Title + "Step01Dash"),
				new(Title + "02Dash", "Editiermodus" , "Um dem Dashboard Elemente hinzuzufügen, entfernen oder zu bearbeiten muss man in den Editiermodus wechseln", Title + "Step02Dash"){ShowNextButton = IsEditMode},
				new(Title + "03Dash", "Kuchendiagramm" , "Zeigt die aktuellen Werte von mehreren Datenreihen im Vergleich an", Title + "Step03Dash"),
				new(Title + "04Dash", "Skalenanzeige (Werte)" , "Ähnlich wie das Kuchendiagramm", Title + "Step04Dash"),
				new(Title + "05Dash", "Skalenanzeige (Werte)" , "Zeigt die Werte in Prozent an", Title + "Step05Dash"),
				new(Title + "06Dash", "Werteanzeige" , "Zeigt den aktuellen Wert inklusive dessen Einheit an", Title + "Step06Dash"),
				new(Title + "07Dash", "Ein/Aus Anzeige" , "Zeigt an ob der aktuelle Wert Ein (1) oder Aus (0) ist", Title + "Step07Dash"),
				new(Title + "08Dash", "Wertänderungsanzeige" , "Enthält eine Liste aller Wertänderungen der letzten Tage", Title + "Step08Dash"),
				new(Title + "09Dash", "Einfaches Diagramm" , "Alle Wertänderungen der letzten Tage in einem einfach gehaltenem Diagramm, welches die neuesten Werte anhängt", Title + "Step09Dash"),
				new(Title + "10Dash", "Anmerkung" , "Eine Textbox welche es erlaubt Kommentare oder Beschreibungen zu hinterlassen", Title + "Step10Dash"),
				new(Title + "11Dash", "Größe verändern" , "Um die Größe des Dashboards in die Höhe anzupassen kann man hier ziehen. Die Breite des Dashboards passt sich an den Inhalt an", Title + "Step11Dash"),
				new(Title + "12Dash", "Rechtsclickmenü" , "Weitere Funktionen der einzelnen Elemente sind in deren Rechtsclickmenüs zu finden", Title + "Step12Dash"),
				new(Title + "13Dash", "Editiermodus verlassen" , "Abschließend kann man den Editiermodus mit dem 'Bestätigen' Knopf verlassen", Title + "Step13Dash"),
			];
		}
		else
		{
			_FeatureTour.Steps =
			[
				new(Title + "00Dash", "Dashboard" , new ContentImageViewModel()
				{
					Text = "The dashboard can be freely filled with elements in any size. These elements can be dragged onto the area"
				}, Title + "Step00Dash")
				{
					ContentDataTemplateKey = "ImageTemplateAddDashElementsGif"
				},
				new(Title + "01Dash", "Datarows" , "Just like the Diagramm datarows need to be dragged onto the elements to be added to them", Title + "Step01Dash"),
				new(Title + "02Dash", "Edit mode" , "To add, remove, or edit elements on the dashboard, you need to switch to edit mode", Title + "Step02Dash"){ShowNextButton = IsEditMode},
				new(Title + "03Dash", "Pie chart" , "Displays current values from multiple data series in comparison", Title + "Step03Dash"),
				new(Title + "04Dash", "Gauge (values)" , "Similar to the pie chart", Title + "Step04Dash"),
				new(Title + "05Dash", "Gauge (%)" , "Displays the values in percentage", Title + "Step05Dash"),
				new(Title + "06Dash", "Value display" , "Displays the current value including its unit", Title + "Step06Dash"),
				new(Title + "07Dash", "Toggle display" , "Indicates whether the current value is on (1) or off (0)", Title + "Step07Dash"),
				new(Title + "08Dash", "Value changes" , "Contains a list of all value changes over the past days", Title + "Step08Dash"),
				new(Title + "09Dash", "Simple diagram" , "All value changes of the past days in a simple diagram that appends the newest values", Title + "Step09Dash"),
				new(Title + "10Dash", "Annotation" , "A textbox that allows the user to describe or label something", Title + "Step10Dash"),
				new(Title + "11Dash", "Resize" , "To adjust the height of the dashboard, you can drag here. The width of the dashboard adapts to the content", Title + "Step11Dash"),
				new(Title + "12Dash", "Right-Click Menu" , "Additional functions of individual elements can be found in their right-click menus", Title + "Step12Dash"),
				new(Title + "13Dash", "Exit Edit Mode" , "Finally, you can exit the edit mode using the 'Confirm' button", Title + "Step13Dash"),
			];
		}

		if (TourNavigator is not null)
		{
			// Entering edit mode is attached to the edit-mode step only when the dashboard is not
			// already editing at setup time.
			if (!IsEditMode)
				TourNavigator.ForStep(Title + "Step02Dash").AttachDoable(currentStep => EditDashboard());

			TourNavigator.ForStep(Title + "Step01Dash").AttachDoable(currentStep => OpenDKSelection());

			TourNavigator.ForStep(Title + "Step13Dash").AttachDoable(currentStep => ConfirmEdit());

			TourNavigator.OnClosed().Execute(x =>
			{
				// Clearing the tour lets StartFeatureTour build a fresh one next time.
				_FeatureTour = null;

				//This forces the data grid to reload
				Title = Title.ToString();
			});
		}
	}

	private void StartTour()
	{
		if (_FeatureTour is null)
			return;

		_FeatureTour.Start();
	}

	/// <summary>
	/// CloseIf calls Close and GoNextIf calls GoNext when the current step matches.
	/// </summary>
	protected override void CloseIf(string matchingID) => TourNavigator.IfCurrentStepEquals(matchingID).Close();
	protected override void GoNextIf(string matchingID) => TourNavigator.IfCurrentStepEquals(matchingID).GoNext();
}
