/*
 * Clipboard service that discards all text passed to it.
 */
namespace SiMon_Common.Services;

public class EmptyClipboardService : SiMon_Common.Interfaces.Services.IClipboardService
{
    public void CopyToClipboard(string text)
    {
        // do nothing
    }
}
