/*
 * Hosts a meter analysis view and walks the user through picking how selected meters are added to
 * the analysis. Meters come in by drag and drop or by the add buttons, and each path ends in
 * OpenWrapPanelSelection. That method resets the pending choices and fills one wrap panel with
 * buttons step by step: aggregation, then year, month, day and weekday as far as the view model's
 * flags allow. Clicking a button stores the choice in a field and loads the next step, and
 * ConfirmSelection adds every pending meter once a branch is finished. The remaining handlers sync
 * the level combo box, resize a grid, highlight rows and pass mouse-wheel scrolling between nested
 * scroll viewers.
 */
using CommunityToolkit.Mvvm.Input;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using SiMon_Common.Extensions;
using SiMon_Classes;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace IxvaNor.Controls.WPF.Controls
{
  [TemplatePart(Name = "PART_DragThumb", Type = typeof(Thumb))]
  [TemplatePart(Name = "PART_ResizeGrid", Type = typeof(Grid))]
  [TemplatePart(Name = "PART_AggregationLevelComboBox", Type = typeof(ComboBox))]
  [TemplatePart(Name = "PART_ContentControl", Type = typeof(ContentControl))]
  [TemplatePart(Name = "PART_SelectionWrapPanel", Type = typeof(WrapPanel))]
  [TemplatePart(Name = "PART_MeterListBorder", Type = typeof(Border))]
  [TemplatePart(Name = "PART_DiagramBorder", Type = typeof(Border))]
  [TemplatePart(Name = "PART_SelectedMetersDataGrid", Type = typeof(DataGrid))]
  [TemplatePart(Name = "PART_MeterDataGrid", Type = typeof(DataGrid))]
  [TemplatePart(Name = "PART_MetersScrollViewer", Type = typeof(ScrollViewer))]
  public partial class MeterAnalasysControl : UserControl
  {
    /// <summary>
    /// Set in OnApplyTemplate and stays null if the template lacks the part, so every user checks
    /// it first.
    /// </summary>
    private Grid? _ResizeGrid;
    private WrapPanel? _SelectionWrapPanel;
    /// <summary>
    /// Meters waiting for the step-by-step choices. Each step reads it and ConfirmSelection adds
    /// each of them with the same choices.
    /// </summary>
    private List<MeterBasis> _MetersToAdd = [];
    private DataGrid? _MeterDataGrid;
    /// <summary>
    /// Choices gathered across the button steps. They are reset before every new selection, so null
    /// means the step was skipped or not reached yet.
    /// </summary>
    private int? _SelectedYear = null;
    private int? _SelectedMonth = null;
    private int? _SelectedDay = null;
    private Aggregation? _SelectedAggregation = null;
    private AggregationWeekdays? _SelectedAggregationWeekdays = null;

    /// <summary>
    /// Event handlers are attached only to parts found under the expected name and type, so a
    /// missing part silently disables its feature.
    /// </summary>
    public override void OnApplyTemplate()
    {
      base.OnApplyTemplate();

      // Template bezieht sich auf TemplatePart der XAML-Datei!
      // Bei Umbennung von Namen, müssen diese angepasst werden, sonst wird das Template nicht richtig initialisiert
      if (GetTemplateChild("PART_DragThumb") is Thumb dragThumb) dragThumb.DragDelta += Thumb_DragDelta;
      _SelectionWrapPanel = GetTemplateChild("PART_SelectionWrapPanel") as WrapPanel;
      _ResizeGrid = GetTemplateChild("PART_ResizeGrid") as Grid;
      // The same handler clears selection on focus loss for both grids, but only this grid reacts
      // to selection changes with highlighting.
      if (GetTemplateChild("PART_SelectedMetersDataGrid") is DataGrid dataGrid)
      {
        dataGrid.LostFocus += DataGrid_LostFocus;
        dataGrid.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;
        dataGrid.SelectionChanged += DataGrid_SelectionChanged;
      }

      _MeterDataGrid = GetTemplateChild("PART_MeterDataGrid") as DataGrid;
      if(_MeterDataGrid != null) _MeterDataGrid.LostFocus += DataGrid_LostFocus;

      if (GetTemplateChild("PART_MetersScrollViewer") is ScrollViewer metersScrollViewer) metersScrollViewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;
      if (GetTemplateChild("PART_TimespanSelectionScrollViewer") is ScrollViewer timespanSelectionScrollViewer) timespanSelectionScrollViewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;

      if (GetTemplateChild("PART_MeterListBorder") is Border meterListBorder)
      {
        meterListBorder.Drop += MeterListBorder_Drop;
        meterListBorder.DragOver += MeterListBorder_DragOver;
        meterListBorder.DragLeave += MeterListBorder_DragLeave;
      }
      if (GetTemplateChild("PART_DiagramBorder") is Border diagrammBorder)
      {
        diagrammBorder.Drop += DiagramBorder_Drop;
        diagrammBorder.DragOver += DiagramBorder_DragOver;
        diagrammBorder.DragLeave += DiagramBorder_DragLeave;
      }
      if (GetTemplateChild("PART_AggregationLevelComboBox") is ComboBox aggregationLevelComboBox)
      {
        aggregationLevelComboBox.Loaded += AggregationLevelComboBox_Loaded;
        aggregationLevelComboBox.SelectionChanged += AggregationLevelComboBox_SelectionChanged;
      }
    }

    /// <summary>
    /// Clearing the item on the selected-meters grid raises SelectionChanged, which removes the
    /// highlight as well.
    /// </summary>
    private void DataGrid_LostFocus(object sender, RoutedEventArgs e)
    {
      if (sender is not DataGrid dataGrid) return;
      dataGrid.SelectedItem = null;
    }

    private void DataGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      if (base.DataContext is not MeterAnalasysControlViewModel vm || sender is not DataGrid dataGrid) return;

      // All highlights are removed first, so clearing the selection leaves none and a new
      // selection shows only the chosen row via this path.
      vm.RemoveHighlightFromMeters();
      if (dataGrid.SelectedItem is not MeterBarWrapper wrapper) return;
      vm.HighlightMeter(wrapper);
    }

    private void MeterListBorder_DragLeave(object sender, DragEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;
      vm.MeterListHighlightBorderOpacity = 0.6;
    }

    /// <summary>
    /// The border's opacity goes to 0.9 while a drag hovers and back to 0.6 on leave, marking the
    /// drop target.
    /// </summary>
    private void MeterListBorder_DragOver(object sender, DragEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;
      e.Effects = DragDropEffects.Move;
      vm.MeterListHighlightBorderOpacity = 0.9;
    }

    /// <summary>
    /// Only a clsDataKonfig payload is accepted; anything else is ignored and the event stays
    /// unhandled.
    /// </summary>
    private void MeterListBorder_Drop(object sender, DragEventArgs e)
    {
      var dropObj = e.Data.GetData(typeof(clsDataKonfig));
      if (dropObj is not clsDataKonfig dk || DataContext is not MeterAnalasysControlViewModel vm) return;
      vm.AddMeterCommand.Execute(dk);
      e.Handled = true;
    }

    private void DiagramBorder_DragLeave(object sender, DragEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;
      vm.DiagramHighlightBorderOpacity = 0.6;
    }

    private void DiagramBorder_DragOver(object sender, DragEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;
      e.Effects = DragDropEffects.Move;
      vm.DiagramHighlightBorderOpacity = 0.9;
    }

    private void DiagramBorder_Drop(object sender, DragEventArgs e)
    {
      var dropObj = e.Data.GetData(typeof(clsDataKonfig));
      if (dropObj is not clsDataKonfig dk || DataContext is not MeterAnalasysControlViewModel vm) return;
      // A drop on the diagram goes straight into the selection steps for the added meter, unlike a
      // drop on the list.
      var newMeter = vm.TryAddMeterAndReturn(dk);
      OpenWrapPanelSelection([newMeter]);
      e.Handled = true;
    }

    /// <summary>
    /// As a RelayCommand this is exposed as MeterAddClickCommand; the meter is read from the
    /// clicked button's DataContext.
    /// </summary>
    [RelayCommand]
    private void MeterAddClick(RoutedEventArgs e)
    {
      var button = e.Source as Button;
      var meter = button?.DataContext as MeterBasis;
      if (meter == null) return;
      OpenWrapPanelSelection([meter]);
    }

    [RelayCommand]
    private void MeterAddAllClick(RoutedEventArgs e)
    {
      if(DataContext is not MeterAnalasysControlViewModel vm || !vm.Meters.Any()) return;
      OpenWrapPanelSelection(vm.Meters.ToList());
    }

    /// <summary>
    /// The first check keeps the lookup below from running without a view model.
    /// </summary>
    [RelayCommand]
    private void MeterAddRemainingClick(RoutedEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;
      // A meter counts as remaining when no selected entry points to it through
      // MeterInstance.MeterBasis. The query is lazy and runs again for ToList.
      var remainingMeters = vm.Meters.Where(x => !vm.SelectedMeters.Any(y => y.MeterInstance.MeterBasis == x));
      if(!remainingMeters.Any())
      {
        vm.ShowGenericError("All meters have been added atleast once", "Alle Zähler wurden mindestens ein mal hinzugefügt");
        return;
      }
      OpenWrapPanelSelection(remainingMeters.ToList());
    }

    /// <summary>
    /// Does nothing until an aggregation is chosen. Weekdays default to AllDays when that step was
    /// skipped. regenerateAfter is passed through so a batch can delay regeneration until its last
    /// call.
    /// </summary>
    private async Task ConfirmSelection(MeterAnalasysControlViewModel vm, bool regenerateAfter = true)
    {
      if (_SelectedAggregation == null) return;
      foreach (var meter in _MetersToAdd)
        await vm.AddMeterToAnalasys(meter, _SelectedYear, _SelectedMonth, _SelectedDay, _SelectedAggregationWeekdays ?? AggregationWeekdays.AllDays, (Aggregation)_SelectedAggregation, regenerateAfter);
    }

    /// <summary>
    /// Every add path goes through here before ConfirmSelection can run.
    /// </summary>
    private void OpenWrapPanelSelection(List<MeterBasis> metersToAdd)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm) return;

      if (vm.SelectedAggregationLevel == AggregationLevel.None)
      {
        vm.ShowGenericError("No valid meter interval type was set", "Zähler-Interval wurde nicht korrekt gesetzt");
        return;
      }
      // Maps the view model's timespan flag to the number of date steps: 1 year, 2 year and month,
      // 3 down to the day, 0 none.
      int selectedTimespan = 0;
      if (vm.YearsIsSelected) selectedTimespan = 1;
      else if (vm.MonthsIsSelected) selectedTimespan = 2;
      else if (vm.DaysIsSelected) selectedTimespan = 3;

      // Clears choices from an earlier selection, since ConfirmSelection would otherwise reuse
      // them.
      _SelectedDay = null;
      _SelectedMonth = null;
      _SelectedYear = null;
      _SelectedAggregation = null;
      _SelectedAggregationWeekdays = null;

      _MetersToAdd = metersToAdd;
      LoadAggregation(vm, selectedTimespan);
      vm.TimespanSelectionIsOpen = true;
    }
    /// <summary>
    /// First step. Sum keeps the full timespan depth, while Median asks one date level less because
    /// the median is taken over the finer level.
    /// </summary>
    private void LoadAggregation(MeterAnalasysControlViewModel vm, int selectedTimespan)
    {
      if (_SelectionWrapPanel == null) return;
      _SelectionWrapPanel.Children.Clear();

      var content = AppSettings.Language == AppLanguage.Deutsch ? "Summe" : "Sum";
      var button = CreateTextButton(content, true, async () =>
      {
        _SelectedAggregation = Aggregation.Sum;
        await LoadYears(vm, selectedTimespan);
      });
      _SelectionWrapPanel.Children.Add(button);

      // Ergänzung Median-Agregation
      content = "Median ⌀";
      // Median is disabled for the all-time timespan and when no aggregation level is set.
      button = CreateTextButton(content, !vm.AllTimeIsSelected && vm.SelectedAggregationLevel != AggregationLevel.None, async () =>
      {
        _SelectedAggregation = Aggregation.Median;
        // Example: with days selected (3) Median asks year and month (2), and LoadDays then offers
        // weekdays instead of days. With years selected (1) it passes 0 and confirms at once
        // without a year.
        await LoadYears(vm, selectedTimespan - 1);
      });
      _SelectionWrapPanel.Children.Add(button);
    }

    /// <summary>
    /// Either confirms right away or shows the last 30 years, newest first.
    /// </summary>
    private async Task LoadYears(MeterAnalasysControlViewModel vm, int selectedTimespan)
    {
      if (_SelectionWrapPanel == null) return;

      // When years are not allowed or not needed, the selection ends here with year, month and day
      // left null.
      if (!vm.AllowYearSelection || selectedTimespan < 1)
      {
        await ConfirmSelection(vm);
        return;
      }

      _SelectionWrapPanel.Children.Clear();

      var currentDateTime = DateTime.Now;
      var currentYear = currentDateTime.Year;
      // Runs from the current year down to currentYear - 29, so 30 buttons. The same timestamp
      // flows into the later steps.
      for (int selectedYear = currentYear; selectedYear > currentYear - 30; selectedYear--)
      {
        var btnY1 = CreateNumberButton($"{selectedYear}", selectedYear, async (tag) =>
        {
          if (tag is not int selectedYear) return;
          _SelectedYear = selectedYear;
          await LoadMonths(vm, selectedTimespan, currentDateTime, currentYear == selectedYear);
        });
        _SelectionWrapPanel.Children.Add(btnY1);
      }
    }

    /// <summary>
    /// isCurrentYear controls which months are disabled.
    /// </summary>
    private async Task LoadMonths(MeterAnalasysControlViewModel vm, int selectedTimespan, DateTime now, bool isCurrentYear)
    {
      if (_SelectionWrapPanel == null) return;
      if (!vm.AllowMonthSelection || selectedTimespan < 2)
      {
        await ConfirmSelection(vm);
        return;
      }
      _SelectionWrapPanel.Children.Clear();
      var currentMonth = now.Month;
      for (int selectedMonth = 1; selectedMonth <= 12; selectedMonth++)
      {
        // In the current year, months after the current month are disabled; other years enable all
        // twelve.
        var btnM1 = CreateNumberButton($"{CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(selectedMonth)}", selectedMonth, async (tag) =>
        {
          if (tag is not int selectedMonth) return;
          _SelectedMonth = selectedMonth;
          await LoadDays(vm, selectedTimespan, now, isCurrentYear && selectedMonth == currentMonth);
        }, isCurrentYear == false || selectedMonth <= currentMonth);
        _SelectionWrapPanel.Children.Add(btnM1);
      }
    }

    /// <summary>
    /// Depends on year and month having been set by the earlier steps, because it needs the month
    /// length.
    /// </summary>
    private async Task LoadDays(MeterAnalasysControlViewModel vm, int selectedTimespan, DateTime now, bool isCurrentMonth)
    {
      if (_SelectionWrapPanel == null || _SelectedYear == null || _SelectedMonth == null) return;
      // With fewer than 3 levels but days allowed, the Median path lands here and moves to the
      // weekday choice. Otherwise the selection is confirmed.
      if (!vm.AllowDaySelection || selectedTimespan < 3)
      {
        if (vm.AllowDaySelection) await LoadWeekdays(vm);
        else await ConfirmSelection(vm);
        return;
      }
      _SelectionWrapPanel.Children.Clear();
      var currentDay = now.Day;
      // The button count follows the real month length, e.g. 29 for February 2024, and future days
      // of the current month are disabled.
      var daysInSelectedMonth = DateTime.DaysInMonth(_SelectedYear.Value, _SelectedMonth.Value);
      for (int selectedDay = 1; selectedDay <= daysInSelectedMonth; selectedDay++)
      {
        var btnD = CreateNumberButton($"{selectedDay}", selectedDay, async (tag) =>
        {
          if (tag is not int selectedDay) return;
          _SelectedDay = selectedDay;
          await ConfirmSelection(vm);
        }, isCurrentMonth == false || selectedDay <= currentDay);
        _SelectionWrapPanel.Children.Add(btnD);
      }
    }
    /// <summary>
    /// Reached only from LoadDays. For Median it offers all days or a split into weekdays, Saturday
    /// and Sunday.
    /// </summary>
    private async Task LoadWeekdays(MeterAnalasysControlViewModel vm)
    {
      if (_SelectionWrapPanel == null || _SelectedYear == null || _SelectedMonth == null) return;

      // Für Aggregation.Sum kein Weekday Selection-Bedarf
      if(_SelectedAggregation != Aggregation.Median)
      {
        await ConfirmSelection(vm);
        return;
      }

      _SelectionWrapPanel.Children.Clear();

      var content = AppSettings.Language == AppLanguage.Deutsch ? "Alle Tage der Woche" : "All days of the week";
      var btnD = CreateTextButton(content, true, async () =>
      {
        _SelectedAggregationWeekdays = AggregationWeekdays.AllDays;
        await ConfirmSelection(vm);
      });
      _SelectionWrapPanel.Children.Add(btnD);

      content = AppSettings.Language == AppLanguage.Deutsch ? "Wochentage|Sa.|So." : "Weekdays|Sa.|Su.";
      // The split adds each meter three times, once per weekday group.
      btnD = CreateTextButton(content, true, async () =>
      {
        _SelectedAggregationWeekdays = AggregationWeekdays.Weekday;
        // The first two calls skip regeneration, so only the Sunday call regenerates once all
        // three groups are added.
        await ConfirmSelection(vm, false);
        _SelectedAggregationWeekdays = AggregationWeekdays.Saturday;
        await ConfirmSelection(vm, false);
        _SelectedAggregationWeekdays = AggregationWeekdays.Sunday;
        await ConfirmSelection(vm);
      });
      _SelectionWrapPanel.Children.Add(btnD);
    }

    /// <summary>
    /// The number is kept in Tag and handed back on click, so the caller's lambda matches it back
    /// to int.
    /// </summary>
    private static Button CreateNumberButton(string content, int number, Action<object> onClick, bool isActive = true)
    {
      var button = new Button
      {
        Tag = number,
        Content = $"{content}",
        IsEnabled = isActive,
        Width = 82.5,
        Height = 30,
        Margin = new Thickness(0),
      };
      // An async lambda passed as Action<object> runs as async void, so Click returns before the
      // next step finishes loading.
      button.Click += (s, e) => onClick(button.Tag);
      return button;
    }
    private static Button CreateTextButton(string content, bool isActive, Action onClick)
    {
      var button = new Button
      {
        Content = $"{content}",
        IsEnabled = isActive,
        Width = 132,
        Height = 144,
        Margin = new Thickness(0),
      };
      button.Click += (s, e) => onClick();
      return button;
    }

    /// <summary>
    /// Sets the combo box from the view model once it is loaded. This also raises SelectionChanged,
    /// which writes the level back.
    /// </summary>
    private void AggregationLevelComboBox_Loaded(object sender, RoutedEventArgs e)
    {
      if (DataContext is not MeterAnalasysControlViewModel vm || sender is not ComboBox comboBox) return;
      comboBox.SelectedIndex = vm.SelectedAggregationLevel.GetEnumIndex();
    }

    private void AggregationLevelComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      if (sender is not ComboBox comboBox || DataContext is not MeterAnalasysControlViewModel vm) return;
      // Assumes the item order matches the enum values, since the index is cast directly. An index
      // of -1 is cast as it stands.
      vm.SelectedAggregationLevel = (AggregationLevel)comboBox.SelectedIndex;
    }

    /// <summary>
    /// Changes the grid height by the thumb's vertical drag and ignores any change that would make
    /// it negative.
    /// </summary>
    private void Thumb_DragDelta(object sender, DragDeltaEventArgs e)
    {
      if (_ResizeGrid == null || _ResizeGrid.Height + e.VerticalChange < 0) return;
      _ResizeGrid.Height += e.VerticalChange;
    }

    /// <summary>
    /// Only ScrollViewer senders are handled here. The wheel event is kept inside the viewer until
    /// its end is reached.
    /// </summary>
    private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
      if (sender is not ScrollViewer sv) return;

      // A positive Delta scrolls up, so the event is passed on when scrolling up at the top or
      // down at the bottom.
      if ((e.Delta > 0 && sv.VerticalOffset.IsZero()) || (e.Delta < 0 && Math.Abs(sv.VerticalOffset - sv.ScrollableHeight).IsZero()))
      {
        // Den Scroll-Event an das übergeordnete ScrollViewer/Control weiterleiten
        e.Handled = true;

        // A new MouseWheel event is raised from this control so ancestors receive it, because the
        // original is marked handled.
        var eventArg = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta);
        eventArg.RoutedEvent = UIElement.MouseWheelEvent;
        eventArg.Source = sender;
        RaiseEvent(eventArg);
      }
      else
      {
        // Scroll nur im aktuellen ScrollViewer erlauben
        sv.ScrollToVerticalOffset(sv.VerticalOffset - e.Delta);
        // Example: one notch with Delta 120 lowers the offset by 120, moving the content up.
        e.Handled = true;
      }
    }

    /// <summary>
    /// Starts dragging a meter's data configuration when the mouse moves over its TextBlock with
    /// the left button held.
    /// </summary>
    [RelayCommand]
    private void DKMouseMoveEvent(MouseEventArgs e)
    {
      if (e.LeftButton != MouseButtonState.Pressed) return;
      if (e.Source is not TextBlock textBlock) return;
      if (DataContext is not MeterAnalasysControlViewModel vm) return;

      var meter = textBlock.DataContext as MeterBasis;
      if (meter == null) return;

      var datakonfig = meter.BaseDataKonfig;
      if (datakonfig == null) return;

      // The view model is flagged as the drag source for the whole operation. DoDragDrop blocks
      // until the drop ends, so the drop handlers run while the flag is still set.
      vm.StartDragginFromSelf(datakonfig);
      DragDrop.DoDragDrop(textBlock, datakonfig, DragDropEffects.Move);
      vm.StopDragginFromSelf();
    }
  }
}
