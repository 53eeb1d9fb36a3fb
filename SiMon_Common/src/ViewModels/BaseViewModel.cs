using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Messaging;

namespace SiMon_Common.ViewModels;

/// <summary>
/// Base of the view models: property change notification and the messenger they communicate through.
/// </summary>
public abstract class BaseViewModel : ObservableObject, IViewModel
{
    protected IMessenger Messenger { get; }

    protected BaseViewModel(IMessenger messenger)
    {
        Messenger = messenger;
    }
}
