using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message class has been extended in order to be able, to pass on a result as payload
// to the opening local window receiver, which can consumer it, as soon as it has been closed
// ( e.g. Datakonfigname, so that tree scrolling / focus is set)
public class CloseLocalWindowMessage : IMessage
{
    public CloseLocalWindowMessage()
        : base()
    { 
        HasPayload = false;
    }
    public CloseLocalWindowMessage(object payload)
        : base()
    {
        // A null payload gives HasPayload false, the same as the parameterless constructor, so
        // check HasPayload before reading Payload.
        HasPayload = payload != null;
        Payload = payload;
    }
    public bool HasPayload { get; }
    public object Payload { get; }
}
