namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Clipboard access behind an interface so view models stay platform independent.
/// </summary>
public interface IClipboardService
{
    /// <summary>
    /// Copies the given string to the clipboard.
    /// </summary>
    void CopyToClipboard(string text);
}
