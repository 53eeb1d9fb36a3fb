/*
 * An observable string key/value pair; both generated properties start as empty strings.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace SiMon_Common.Models;

public partial class StringStringKeyValuePair : ObservableObject
{
    [ObservableProperty] private string _Key = "";
    [ObservableProperty] private string _Value = "";
}
