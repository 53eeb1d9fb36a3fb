using CommunityToolkit.Mvvm.Messaging;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.ViewModels;
using SiMon_Classes;

namespace IxvaNor.Controls.WPF.Views;

/// <summary>
/// The screen of a ScottPlotViewModel: configurations, the data point list, the diagrams, dashboards
/// and meter analyses, settings and the formula creator.
/// </summary>
public partial class ScottPlotView : UserControl
{
    public ScottPlotView() => InitializeComponent();

    // The tour starts with the screen unless the user chose not to show it on start up.
    private void ScottPlotView_Loaded(object sender, RoutedEventArgs e)
    {
        if (!AppSettings.HideFeatureTourOnStartup && DataContext is ScottPlotViewModel viewModel)
            viewModel.StartFeatureTourCommand.Execute(null);
    }

    // A data point is dragged onto a diagram, a dashboard or a meter analysis; while it is dragged
    // they show where it can be dropped.
    private void DataKonfigs_MouseMove(object sender, MouseEventArgs e)
    {
        if (e.LeftButton != MouseButtonState.Pressed || DataContext is not ScottPlotViewModel viewModel
            || (e.OriginalSource as FrameworkElement)?.DataContext is not clsDataKonfig dk)
            return;

        viewModel.StartDragging(dk.sName);
        DragDrop.DoDragDrop((DependencyObject)sender, dk, DragDropEffects.Move | DragDropEffects.Copy);
        viewModel.StopDragging();
    }

    private void Elements_SizeChanged(object sender, SizeChangedEventArgs e)
    {
        if (DataContext is ScottPlotViewModel viewModel)
            viewModel.GridHeightGet = e.NewSize.Height;
    }

    private void Help_Click(object sender, RoutedEventArgs e)
    {
        if (Window.GetWindow(this)?.DataContext is MainViewModel mainViewModel)
            mainViewModel.Messenger.Send(new OpenUserManualMessage());
    }
}
