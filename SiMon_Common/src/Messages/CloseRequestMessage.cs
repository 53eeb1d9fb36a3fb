/*
 * Carries a request to close, with an optional reason that defaults to empty.
 */
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

public class CloseRequestMessage(string reason = "") : IMessage
{    
    public string? CloseReason { get; set; } = reason;
}
