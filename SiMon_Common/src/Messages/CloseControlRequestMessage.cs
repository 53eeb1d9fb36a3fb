using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages
{
    //Identifier is needed, to indicate which closing action is being requested, e.g. for controlling
    // subparts of the view.
    public class CloseControlRequestMessage(string identifier, string reason = "") : IMessage
    {
        public string Identifier { get; } = identifier;
        /// <summary>
        /// CloseReason defaults to an empty string, never null, when no reason is given.
        /// </summary>
        public string CloseReason { get; } = reason;
    }
}
