/*
 * An observable display row for a running container that copies the ID, creation time, name and
 * port out of the found container data; CommunityToolkit generates the public, change-notifying
 * properties from the underscored fields.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Common.ReturnValues;

namespace SiMon_Common.Models;

public partial class RunningContainerDisplayItem : ObservableObject
{
    [ObservableProperty] private string _ContainerID;
    [ObservableProperty] private string _ShortContainerID;
    [ObservableProperty] private string _ContainerName;
    [ObservableProperty] private int _ContainerPort;
    [ObservableProperty] private DateTime _Created;
    [ObservableProperty] private FoundContainerAndData _ContainerData;


    public RunningContainerDisplayItem(FoundContainerAndData data)
    {
        ContainerData = data;
        ContainerID = data.RunningContainer.ContainerID;
        // Needs an ID of at least 12 characters, or Substring throws; a 64-character ID keeps only
        // its first 12.
        ShortContainerID = ContainerID.Substring(0, 12);
        Created = data.RunningContainer.Created;
        ContainerName = data.StartupData.ContainerName;
        ContainerPort = data.StartupData.ContainerPort;
    }
}
