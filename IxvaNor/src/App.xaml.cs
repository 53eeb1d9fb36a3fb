using IxvaNor.Controls.WPF.Services;
using IxvaNor.Library;
using IxvaNor.Library.ViewModels;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Common.Interfaces.Services;
using SiMon_CommonControls.WPF.ViewModels;

namespace IxvaNor;

/// <summary>
/// Starts the ValueViewer: builds the services, loads the stored settings and shows the main window
/// with the login.
/// </summary>
public partial class App : Application
{
    protected override async void OnStartup(StartupEventArgs e)
    {
        base.OnStartup(e);

        var bootLoader = new BootLoader();
        IServiceProvider provider = bootLoader.CreateProvider();
        await BootLoader.LoadLocalSettings(provider.GetRequiredService<ILocalStorageService>());
        // The stored language is applied through AppSettings, which also switches the texts.
        AppSettings.ChangeLanguage(AppSettings.Language);
        await BootLoader.LateInit(provider);

        MainWindow = new MainWindow(provider.GetRequiredService<MainViewModel>(), provider.GetRequiredService<LoginViewModel>());
        MainWindow.Show();
    }
}
