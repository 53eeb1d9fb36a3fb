namespace SiMon_Common.Enums;

/// <summary>
/// The reply of a window that was opened through a request message.
/// </summary>
public enum DialogResultType
{
    None,
    Confirmed,
    Cancelled
}
