/*
 * Message with no data, signalling that a drag has finished.
 */
using SiMon_Common.Interfaces;

namespace IxvaNor.Library.Models.Messages;

public class DragFinishedMessage : IMessage
{
    public DragFinishedMessage()
    {
    }
}
