using IxvaNor.Library.ViewModels;
using SiMon_Common.ViewModels;
using SiMon_CommonControls.WPF.ViewModels;

namespace IxvaNor;

/// <summary>
/// The main window: the login view until a login has created the content, then the content; above
/// it the user manual, the notifications and the busy indicator.
/// </summary>
public partial class MainWindow : Window
{
    public MainWindow(MainViewModel mainViewModel, LoginViewModel loginViewModel)
    {
        InitializeComponent();
        DataContext = mainViewModel;
        LoginView.DataContext = loginViewModel;
    }

    private void CloseDetails_Click(object sender, RoutedEventArgs e)
    {
        if (sender is FrameworkElement { DataContext: BaseNotificationDetailViewModel details })
            details.Details = null;
    }
}
