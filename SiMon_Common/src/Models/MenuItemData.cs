namespace SiMon_Common.Models;

/// <summary>
/// A menu entry: its header and the view model type it switches to.
/// </summary>
public record MenuItemData(string Header, Type TargetViewModelType);
