namespace SiMon_Common.ViewModels;

/// <summary>
/// Marks a view model a view can be switched to (see SwitchViewMessage).
/// </summary>
public interface IViewModel
{
}
