/*
 * Holds the startup screen's selected user profile as observable state, and copies its ID, display
 * name, port and host identifier into separate bindable properties when a non-null profile is
 * assigned.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Classes;
using System.Diagnostics.CodeAnalysis;

namespace IxvaNor.Library.ViewModels;

public partial class StartupViewModel : ViewModelBase
{
    [ObservableProperty]
    private clsUserProfile? _Profile;

    [ObservableProperty]
    private string _ProfileName = "";

    [ObservableProperty]
    private int _ProfileID = 0;

    [ObservableProperty]
    private int _ProfilePort = 80;

    [ObservableProperty]
    private string _ProfileIdentifier = "";

    partial void OnProfileChanged(clsUserProfile? oldValue, clsUserProfile? newValue)
    {
        // Setting the profile to null leaves the last copied values in place instead of resetting
        // them.
        if (newValue == null) return;

        ProfileID = newValue.ID;
        ProfileName = newValue.DisplayName;
        ProfilePort = newValue.Port;
        ProfileIdentifier = newValue.HostIdentifier;
    }
}
