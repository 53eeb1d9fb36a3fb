/*
 * An information message with a timestamp; if the timestamp is left out or passed as
 * default(DateTime), the constructor uses the current local time.
 */
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

public class BackgroundInformationMessage : IMessage
{
    public string Message { get; }
    public DateTime Timestamp { get; }

    public BackgroundInformationMessage(string message, DateTime timestamp = default)
    {
        Message = message;
        Timestamp = timestamp == default ? DateTime.Now : timestamp;
    }
}
