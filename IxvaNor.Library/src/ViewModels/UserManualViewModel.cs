/*
 * Passes the injected messenger to the shared base view model and adds no behaviour of its own.
 */
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Common.ViewModels;

namespace IxvaNor.Library.ViewModels
{
    public class UserManualViewModel : BaseViewModel
    {
        public UserManualViewModel(IMessenger messenger)
            : base(messenger) { }
    }
}
