/*
 * A theme choice that pairs a theme value with its description and a default flag; all three are
 * fixed at construction, so nothing raises change notifications.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Classes;

namespace SiMon_Common.Models;

public partial class ThemeHelper : ObservableObject
{
    public string Description { get; }
    public CurrentAppTheme Theme { get; }
    public bool IsDefault { get; }

    public ThemeHelper(CurrentAppTheme theme, string description, bool isDefault = false)
    {
        Theme = theme;
        Description = description;
        IsDefault = isDefault;
    }
}
