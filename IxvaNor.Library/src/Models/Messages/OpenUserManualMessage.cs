using SiMon_Common.Interfaces;

namespace IxvaNor.Library.Models.Messages;

/// <summary>
/// Message to request opening the user's manual window or bringing it to focus.
/// </summary>
public class OpenUserManualMessage : IMessage
{
    /// <summary>
    /// Creates a new <see cref="OpenUserManualMessage"/>.
    /// </summary>
    public OpenUserManualMessage()
    {
    }
}
