using SiMon_CommonControls.WPF.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace SiMon_CommonControls.WPF.Views;

/// <summary>
/// Login view: profile, password and remember; its LoginViewModel does the login.
/// </summary>
public partial class LoginControl : UserControl
{
    public LoginControl()
    {
        InitializeComponent();
    }

    // A PasswordBox's password can't be bound, so it is handed to the view model here.
    private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
    {
        if (DataContext is LoginViewModel viewModel)
            viewModel.Password = ((PasswordBox)sender).Password;
    }
}
