namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Basic service for handling basic keyboard interaction status requests.
/// </summary>
public interface IKeyboardService
{
    /// <summary>
    /// Returns whether the ALT key is currently pressed or not.
    /// </summary>
    bool AltPressed();

    /// <summary>
    /// Returns whether the SHIFT key is currently pressed or not.
    /// </summary>
    bool ShiftPressed();

    /// <summary>
    /// Returns whether the CTRL key is currently pressed or not.
    /// </summary>
    bool CtrlPressed();

    /// <summary>
    /// Returns whether the ESC key is currently pressed or not.
    /// </summary>
    bool EscPressed();
}
