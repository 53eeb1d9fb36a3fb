/*
 * Code-behind for a templated tab that hosts plot items, an add area and a context menu, all tied
 * to a ScottPlotControlViewModel taken from DataContext. OnApplyTemplate finds the named template
 * parts and wires their mouse events, so the handlers do nothing until the template is applied.
 * Mouse enter and leave on the scroll viewer, together with a six-second timer, keep the view
 * model's IsMouseInsideDKsTab flag up to date. The view model's DkContextMenuOpen event opens the
 * template's menu with the chosen plot container in Tag. Two generated commands start
 * drag-and-drop of the data source behind a plot item or behind the X axis.
 */
using CommunityToolkit.Mvvm.Input;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IxvaNor.Controls.WPF.ViewModels;
using Application = System.Windows.Application;
using HandyControl.Tools.Extension;
using SiMon_Classes;
using SiMon_Common.Extensions;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels.Base;

namespace IxvaNor.Controls.WPF.Controls;

[TemplatePart(Name = "PART_ScrollViewer", Type = typeof(ScrollViewer))]
[TemplatePart(Name = "PART_FakeAddGrid", Type = typeof(Grid))]
[TemplatePart(Name = "PART_RealAddGrid", Type = typeof(Grid))]
[TemplatePart(Name = "PART_DkContextMenu", Type = typeof(ContextMenu))]
public partial class DKsTabContentControl : UserControl
{
  /// <summary>
  /// The two add grids swap visibility: hovering the fake grid shows the real one, and leaving the
  /// real grid or re-entering the scroll viewer restores the fake one.
  /// </summary>
  private Grid? _FakeAddGrid;
  private Grid? _RealAddGrid;
  private ContextMenu? _DkContextMenu;
  /// <summary>
  /// Runs only between a scroll viewer MouseEnter and the first tick that finds the mouse outside.
  /// </summary>
  private readonly System.Windows.Threading.DispatcherTimer _Timer = new();
  private bool _IsMouseInside;

  public DKsTabContentControl()
  {
    DataContextChanged += DKsTabContentControl_DataContextChanged;
  }

  /// <summary>
  /// Moves the DkContextMenuOpen subscription from the old view model to the new one, so only the
  /// current view model can open the menu.
  /// </summary>
  private void DKsTabContentControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
  {
    if (e.OldValue is ScottPlotControlViewModel oldVm) oldVm.DkContextMenuOpen -= DkContextMenuOpen;
    if (DataContext is ScottPlotControlViewModel newVm) newVm.DkContextMenuOpen += DkContextMenuOpen;
  }

  public override void OnApplyTemplate()
  {
    base.OnApplyTemplate();

    var scrollViewer = GetTemplateChild("PART_ScrollViewer") as ScrollViewer;
    if (scrollViewer != null)
    {
      scrollViewer.MouseEnter += ScrollViewer_MouseEnter;
      scrollViewer.MouseLeave += ScrollViewer_MouseLeave;
      scrollViewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;
      scrollViewer.ContextMenuOpening += ScrollViewer_ContextMenuOpening;
    }

    _FakeAddGrid = GetTemplateChild("PART_FakeAddGrid") as Grid;
    if (_FakeAddGrid != null)
    {
      _FakeAddGrid.MouseMove += FakeAddGrid_MouseMove;
      _FakeAddGrid.MouseEnter += FakeAddGrid_MouseEnter;
    }

    _RealAddGrid = GetTemplateChild("PART_RealAddGrid") as Grid;
    if (_RealAddGrid != null) _RealAddGrid.MouseLeave += RealAddGrid_MouseLeave;

    _DkContextMenu = GetTemplateChild("PART_DkContextMenu") as ContextMenu;
    // The menu part comes from this control's template, so its DataContext and Tag are set by hand
    // each time it is opened.
    _DkContextMenu?.Show();

    _Timer.Interval = TimeSpan.FromSeconds(6);
    _Timer.Tick += Timer_Tick;
  }

  /// <summary>
  /// Delays clearing IsMouseInsideDKsTab: after a MouseLeave the flag stays true until the next
  /// six-second tick, and the timer then stops until the mouse enters again.
  /// </summary>
  private void Timer_Tick(object? sender, EventArgs e)
  {
    if (DataContext is not ScottPlotControlViewModel vm) return;

    if (!_IsMouseInside)
    {
      _Timer.Stop();
      vm.IsMouseInsideDKsTab = false;
    }
  }

  /// <summary>
  /// Stops the scroll viewer's own context menu, so the menu only opens through the view model's
  /// DkContextMenuOpen event.
  /// </summary>
  private void ScrollViewer_ContextMenuOpening(object sender, ContextMenuEventArgs e)
  {
    e.Handled = true;
  }

  private void DkContextMenuOpen(object? sender, PlotContainerEventArgs e)
  {
    if (_DkContextMenu == null) return;

    _DkContextMenu.DataContext = DataContext;
    // Only these four container types are stored in Tag; for any other type Tag keeps whatever
    // container it held from the last opening.
    if (e.PlotContainer is BarPlotContainer barContainer)
      _DkContextMenu.Tag = barContainer;
    else if (e.PlotContainer is SignalPlotContainer signalContainer)
      _DkContextMenu.Tag = signalContainer;
    else if (e.PlotContainer is StackedLinePlotContainer stackedContainer)
      _DkContextMenu.Tag = stackedContainer;
    else if (e.PlotContainer is ScatterPlotContainer scatterContainer)
      _DkContextMenu.Tag = scatterContainer;

    _DkContextMenu.IsOpen = true;
    _DkContextMenu.Show();
  }

  private void ScrollViewer_MouseLeave(object sender, MouseEventArgs e)
  {
    if (DataContext is not ScottPlotControlViewModel viewModel) return;
    _IsMouseInside = false;
  }

  private void ScrollViewer_MouseEnter(object sender, MouseEventArgs e)
  {
    ResetAddGrids();
    if (DataContext is not ScottPlotControlViewModel viewModel) return;
    viewModel.IsMouseInsideDKsTab = true;
    _IsMouseInside = true;
    _Timer.Start();
  }

  private void RealAddGrid_MouseLeave(object sender, MouseEventArgs e) => ResetAddGrids();

  private void ResetAddGrids()
  {
    if (_RealAddGrid == null || _FakeAddGrid == null) return;
    _RealAddGrid.Visibility = Visibility.Hidden;
    _FakeAddGrid.Visibility = Visibility.Visible;
  }

  private void FakeAddGrid_MouseEnter(object sender, MouseEventArgs e) => OnEnter();

  private void FakeAddGrid_MouseMove(object sender, MouseEventArgs e) => OnEnter();

  private void OnEnter()
  {
    if (_RealAddGrid == null || _FakeAddGrid == null) return;
    _RealAddGrid.Visibility = Visibility.Visible;
    _FakeAddGrid.Visibility = Visibility.Hidden;
  }

  private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
  {
    if (sender is not ScrollViewer viewer) return;

    // At the top while scrolling up, or at the bottom while scrolling down, the wheel event is
    // swallowed and raised again as MouseWheel from this control, so an outer scroll area can take
    // over.
    if (e.Delta > 0 && viewer.VerticalOffset.IsZero() || e.Delta < 0 && Math.Abs(viewer.VerticalOffset - viewer.ScrollableHeight).IsZero())
    {
      e.Handled = true;

      var args = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
      {
        RoutedEvent = MouseWheelEvent,
        Source = sender
      };

      RaiseEvent(args);
    }
    else
    {
      // Otherwise the offset moves by the raw Delta: a Delta of 120 at offset 300 scrolls to 180.
      viewer.ScrollToVerticalOffset(viewer.VerticalOffset - e.Delta);
      e.Handled = true;
    }
  }

  [RelayCommand]
  private void DKMouseMoveEvent(MouseEventArgs e)
  {
    if (e.LeftButton != MouseButtonState.Pressed || e.Source is not FrameworkElement element || DataContext is not ScottPlotControlViewModel viewModel) return;
    if (element.DataContext is not IPlotContainer container || container.Plottable is not ScottPlot.IHasLegendText textPlottable) return;

    var name = textPlottable.LegendText;
    var clsDataKonfig = viewModel.DataKonfigs.FirstOrDefault(x => x?.sName == name);
    var formula = viewModel.FormulaInstances.FirstOrDefault(x => x?.Name == name);
    var csv = viewModel.CsvData.FirstOrDefault(x => x?.Name == name);

    if (clsDataKonfig != null)
    {
      viewModel.StartDragginFromSelf(clsDataKonfig);
      DragDrop.DoDragDrop(element, clsDataKonfig, DragDropEffects.Move);
    }
    else if (formula != null)
    {
      viewModel.StartDragginFromSelf(formula);
      DragDrop.DoDragDrop(element, formula, DragDropEffects.Move);
    }
    else if (csv != null)
    {
      viewModel.StartDragginFromSelf(csv);
      DragDrop.DoDragDrop(element, csv, DragDropEffects.Move);
    }
    viewModel.StopDragginFromSelf();
  }

  [RelayCommand]
  private void XDataMouseMoveEvent(MouseEventArgs e)
  {
    if (e.LeftButton != MouseButtonState.Pressed || e.Source is not FrameworkElement element || DataContext is not ScottPlotControlViewModel viewModel) return;
    var xDataSourceObj = viewModel.XAxisData?.GetDataSource();

    if (xDataSourceObj is clsDataKonfig dataKonfig)
    {
      viewModel.StartDragginFromSelf(dataKonfig);
      DragDrop.DoDragDrop(element, dataKonfig, DragDropEffects.Move);
    }
    else if (xDataSourceObj is FormulaInstance instance)
    {
      viewModel.StartDragginFromSelf(instance);
      DragDrop.DoDragDrop(element, instance, DragDropEffects.Move);
    }
    else if (xDataSourceObj is CsvImportData csv)
    {
      viewModel.StartDragginFromSelf(csv);
      DragDrop.DoDragDrop(element, csv, DragDropEffects.Move);
    }
    viewModel.StopDragginFromSelf();
  }
}
