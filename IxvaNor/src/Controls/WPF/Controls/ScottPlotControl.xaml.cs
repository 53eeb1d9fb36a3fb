/*
 * Code-behind for a templated plot control that wires its named template parts to handlers and
 * passes the results to the ScottPlotControlViewModel in DataContext. Dropped signal, formula or
 * CSV data is added to the view model, and the plot is then regenerated. A 100 ms dispatcher timer
 * and a click counter together detect a left double-click on the plot, which shows or hides the
 * tab control. When a scroll viewer reaches its top or bottom, the mouse wheel is handed on to
 * outer containers.
 */
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Classes;
using SiMon_Common.Extensions;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using System.Data;
using System.Windows.Media;
using System.Windows.Threading;
using System.Text.Json;

namespace IxvaNor.Controls.WPF.Controls;

[TemplatePart(Name = "PART_PlotGrid", Type = typeof(Grid))]
[TemplatePart(Name = "PART_DropBorder", Type = typeof(Border))]
[TemplatePart(Name = "PART_XDropBorder", Type = typeof(Border))]
[TemplatePart(Name = "PART_PlotBorder", Type = typeof(Border))]
[TemplatePart(Name = "PART_HorizontalThumb", Type = typeof(System.Windows.Controls.Primitives.Thumb))]
[TemplatePart(Name = "PART_TabControl", Type = typeof(TabControl))]
[TemplatePart(Name = "PART_ContentControl", Type = typeof(ContentControl))]
[TemplatePart(Name = "PART_ConfirmButton", Type = typeof(Button))]
[TemplatePart(Name = "PART_CancelButton", Type = typeof(Button))]
[TemplatePart(Name = "PART_LinePositionTextBox", Type = typeof(TextBox))]
[TemplatePart(Name = "PART_TimespanTabScrollViewer", Type = typeof(ScrollViewer))]
public class ScottPlotControl : UserControl
{
    /// <summary>
    /// This is the plot area resized by the horizontal thumb. It stays null if the template lacks
    /// PART_PlotGrid, and then dragging does nothing.
    /// </summary>
    private Grid? _PlotGrid;
    /// <summary>
    /// Tab control toggled by a double-click on the plot; while it is null the plot's mouse handler
    /// returns at once.
    /// </summary>
    private TabControl? _TabControl;

    /// <summary>
    /// Each part is looked up by name and wired only if it exists with the expected type, so a
    /// template may omit any of them.
    /// </summary>
    public override void OnApplyTemplate()
    {
        base.OnApplyTemplate();

        if (GetTemplateChild("PART_HorizontalThumb") is System.Windows.Controls.Primitives.Thumb hThumb)
            hThumb.DragDelta += Thumb_DragDelta;

        _PlotGrid = GetTemplateChild("PART_PlotGrid") as Grid;

        if (GetTemplateChild("PART_DropBorder") is Border dropBorder)
        {
            dropBorder.DragOver += DropBorder_DragOver;
            dropBorder.Drop += DropBorder_Drop;
            dropBorder.DragLeave += DropBorder_DragLeave;
        }

        if (GetTemplateChild("PART_XDropBorder") is Border xDropBorder)
        {
            xDropBorder.DragOver += XDropBorder_DragOver;
            xDropBorder.Drop += XDropBorder_Drop;
            xDropBorder.DragLeave += XDropBorder_DragLeave;
        };

        _TabControl = GetTemplateChild("PART_TabControl") as TabControl;
        if (_TabControl != null)
            _TabControl.SelectionChanged += TabControl_SelectionChanged;

        if (GetTemplateChild("PART_PlotBorder") is Border plotBorder)
            plotBorder.MouseDown += PlotBorder_MouseDown;

        if (GetTemplateChild("PART_TimespanTabScrollViewer") is ScrollViewer scrollViewer)
            scrollViewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;

        if (GetTemplateChild("PART_ContentControl") is ContentControl cc)
            cc.ContextMenuOpening += ContentControl_ContextMenuOpening;

        if (GetTemplateChild("PART_CancelButton") is Button cancelButton)
            cancelButton.Click += CancelButton_Click;

        if (GetTemplateChild("PART_ConfirmButton") is Button okButton)
            okButton.Click += ConfirmButton_Click;

        if (GetTemplateChild("PART_LinePositionTextBox") is TextBox textBox)
            textBox.PreviewTextInput += LinePositionTextBox_PreviewTextInput;

        // The timer is configured here but only started by a left click on the plot. Each 100 ms
        // tick adds 0.1 to _Time, so _Time counts seconds since that click.
        _DispatcherTimer.Tick += DispatcherTimer_Tick;
        _DispatcherTimer.Interval = new TimeSpan(0, 0, 0, 0, 100);
    }

    /// <summary>
    /// Lets through a minus sign, the decimal separator of the app language (a dot for English, a
    /// comma otherwise) and text that double.TryParse accepts, such as a digit. Any other text,
    /// such as a letter, is blocked by marking the event handled.
    /// </summary>
    private void LinePositionTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
    {
        if (e.Text == "-")
            return;

        if (e.Text == "." && AppSettings.Language == AppLanguage.English)
            return;

        if (e.Text == "," && AppSettings.Language != AppLanguage.English)
            return;

        if (double.TryParse(e.Text, out _))
            return;

        e.Handled = true;
    }

    private void CancelButton_Click(object sender, EventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        ResetColorPickerProps(viewModel);
    }

    /// <summary>
    /// Applies the colour picked in the popup before closing it; cancel skips this and only closes.
    /// </summary>
    private void ConfirmButton_Click(object sender, EventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        viewModel.UpdateSignalColorFromPopup();
        ResetColorPickerProps(viewModel);
    }

    /// <summary>
    /// Hides the colour popup and resets the selection to white with no target container.
    /// </summary>
    private static void ResetColorPickerProps(ScottPlotControlViewModel vm)
    {
        vm.ColorSelectionVisibility = false;
        vm.SelectedBrush = Brushes.White;
        vm.CurrentColorSelectedContainer = null;
    }

    /// <summary>
    /// Handling the opening event suppresses the content area's context menu.
    /// </summary>
    private void ContentControl_ContextMenuOpening(object sender, ContextMenuEventArgs e) => e.Handled = true;

    private void DropBorder_DragLeave(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        viewModel.HighlightBorderOpacity = 0.6;
    }

    /// <summary>
    /// Opacity 0.9 marks the border as an active drop target, and DragLeave returns it to 0.6.
    /// </summary>
    private void DropBorder_DragOver(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        e.Effects = DragDropEffects.Move;
        viewModel.HighlightBorderOpacity = 0.9;
    }

    /// <summary>
    /// Payload types are tried in a fixed order: clsDataKonfig, FormulaInstance, then
    /// CsvImportData. The first match is added and the plot regenerated. Data of any other type is
    /// ignored, and the drop stays unhandled.
    /// </summary>
    private async void DropBorder_Drop(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        if (e.Data.GetData(typeof(clsDataKonfig)) is clsDataKonfig dataKonfig)
        {
            viewModel.AddData(dataKonfig);
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
            return;
        }

        if (e.Data.GetData(typeof(FormulaInstance)) is FormulaInstance formula)
        {
            viewModel.AddData(formula);
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
            return;
        }
        
        if (e.Data.GetData(typeof(CsvImportData)) is CsvImportData csv)
        {
            viewModel.AddData(csv);
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
        }
    }

    private void XDropBorder_DragLeave(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        viewModel.HighlightXBorderOpacity = 0.6;
    }

    private void XDropBorder_DragOver(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        e.Effects = DragDropEffects.Move;
        viewModel.HighlightXBorderOpacity = 0.9;
    }

    /// <summary>
    /// Same type order as DropBorder_Drop; the only difference is the true flag passed to every
    /// AddData call.
    /// </summary>
    private async void XDropBorder_Drop(object sender, DragEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        if (e.Data.GetData(typeof(clsDataKonfig)) is clsDataKonfig dataKonfig)
        {
            viewModel.AddData(dataKonfig, true);
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
            return;
        }

        if (e.Data.GetData(typeof(FormulaInstance)) is FormulaInstance formula)
        {
            viewModel.AddData(formula, true);
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
            return;
        }
        
        if (e.Data.GetData(typeof(CsvImportData)) is CsvImportData csv)
        {
            viewModel.AddData(csv, true); // true = XAxis
            await viewModel.RegeneratePlot(false);
            e.Handled = true;
        }
    }

    /// <summary>
    /// Advances the guided tour when the second tab is opened during step 04 or the third tab
    /// during step 05. The step keys are built from Title, so a Title of Plot gives PlotStep04Dia.
    /// </summary>
    private void TabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel || sender is not TabControl tabControl)
            return;

        if (tabControl.SelectedIndex == 1)
            viewModel.TourNavigator
                .IfCurrentStepEquals($"{viewModel.Title}Step04Dia")
                .GoNext();
        else if (tabControl.SelectedIndex == 2)
            viewModel.TourNavigator
                .IfCurrentStepEquals($"{viewModel.Title}Step05Dia")
                .GoNext();
    }

    /// <summary>
    /// _ClickCounter is 0 or 1 between presses and reaches 2 only on a double-click. _Time holds
    /// the seconds since the first press, as counted by timer ticks.
    /// </summary>
    private int _ClickCounter = 0;
    private double _Time = 0;
    private readonly DispatcherTimer _DispatcherTimer = new DispatcherTimer();
    private void PlotBorder_MouseDown(object sender, MouseButtonEventArgs e)
    {
        if (_TabControl == null)
            return;

        if (e.LeftButton == MouseButtonState.Pressed)
        {
                // Trace: a first press takes the reset branch, then sets the counter to 1 and
                // starts the timer. A second press at _Time 0.3 raises the counter to 2 and
                // toggles the tabs. A second press at _Time 0.6 resets instead and counts as a new
                // first press.
                if (_ClickCounter == 1 && _Time <= 0.5)
                    _ClickCounter += 1;
                else
                {
                    _ClickCounter = 0;
                    _Time = 0;
                    _DispatcherTimer.Stop();
                }

                if (_ClickCounter == 0)
                {
                    _ClickCounter += 1;
                    _DispatcherTimer.Start();
                }
        }
        else
        {
            // A press without the left button down cancels any pending double-click.
            _ClickCounter = 0;
            _DispatcherTimer.Stop();
            _Time = 0;
            return;
        }

        if (_ClickCounter == 2)
        {
            _ClickCounter = 0;
            _DispatcherTimer.Stop();
            _Time = 0;

            // Only Visible and Collapsed are swapped; a Hidden tab control is left unchanged.
            if (_TabControl.Visibility == Visibility.Visible)
                _TabControl.Visibility = Visibility.Collapsed;
            else if(_TabControl.Visibility == Visibility.Collapsed)
                _TabControl.Visibility = Visibility.Visible;
        }
    }

    private void Thumb_DragDelta(object sender, System.Windows.Controls.Primitives.DragDeltaEventArgs e)
    {
        // A drag that would make the height negative is ignored outright, not clamped to zero.
        if (_PlotGrid == null || _PlotGrid.Height + e.VerticalChange < 0)
            return;

        _PlotGrid.Height += e.VerticalChange;
    }

    private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
        if (sender is not ScrollViewer scrollViewSender)
            return;

        // When the viewer is at the top and the wheel turns up, or at the bottom and the wheel
        // turns down, it cannot scroll further. The wheel is then re-raised as a bubbling
        // MouseWheel event from this control for an outer scroller to handle.
        if ((e.Delta > 0 && scrollViewSender.VerticalOffset.IsZero()) 
            || (e.Delta < 0 && Math.Abs(scrollViewSender.VerticalOffset - scrollViewSender.ScrollableHeight).IsZero()))
        {
            e.Handled = true;

            var eventArg = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
            {
                RoutedEvent = MouseWheelEvent,
                Source = sender,
            };

            RaiseEvent(eventArg);
        }
        else
        {
            // Otherwise the viewer scrolls by the raw delta in pixels: a delta of 120 (wheel up)
            // lowers the offset by 120. Handling the event keeps the viewer from also applying its
            // own wheel scroll.
            scrollViewSender.ScrollToVerticalOffset(scrollViewSender.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }

    private void DispatcherTimer_Tick(object sender, EventArgs e) => _Time += 0.1;
}
