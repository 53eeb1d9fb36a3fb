/*
 * Templated settings content for a plot that wires an optional scroll viewer and regenerate button
 * from its template. Both handlers rely on a ScottPlotControlViewModel in DataContext.
 */
using SiMon_Common.Extensions;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;

namespace IxvaNor.Controls.WPF.Controls;

[TemplatePart(Name = "PART_ScrollViewer", Type = typeof(ScrollViewer))]
public class SettingsTabContentControl : UserControl
{
    public override void OnApplyTemplate()
    {
        base.OnApplyTemplate();

        if (GetTemplateChild("PART_ScrollViewer") is ScrollViewer scrollViewer)
            scrollViewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;

        if (GetTemplateChild("PART_RegenButton") is Button button)
            button.Click += Button_Click;
    }

    /// <summary>
    /// Runs the view model's regenerating command with true and awaits it; without that view model
    /// the click does nothing.
    /// </summary>
    private async void Button_Click(object sender, RoutedEventArgs e)
    {
        if (DataContext is not ScottPlotControlViewModel viewModel)
            return;

        await viewModel.RegeneratingCommand.ExecuteAsync(true);
    }

    private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
        if (sender is not ScrollViewer scrollViewSender)
            return;

        // Same edge rule as the plot control: at the top or bottom, the wheel is re-raised from
        // this control so an enclosing scroller moves instead.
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
            scrollViewSender.ScrollToVerticalOffset(scrollViewSender.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
