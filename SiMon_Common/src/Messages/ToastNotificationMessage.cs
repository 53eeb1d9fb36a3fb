/*
 * Carries one notification text as an IMessage, with no show or hide flag.
 */
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

public class ToastNotificationMessage(string message) : IMessage
{
    public string Message { get; } = message;
}
