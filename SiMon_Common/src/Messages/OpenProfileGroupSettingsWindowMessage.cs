using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using SiMon_Classes;

namespace SiMon_Common.Messages
{
    //This message is a request message, which instructs the window receiving the message to open the 
    // profile group settings dialog
    public class OpenProfileGroupSettingsWindowMessage(clsUserProfileBag bag)
        : RequestMessage<bool>, IMessage
    {
        /// <summary>
        /// The reply is a bool. The bag is handed over by reference, not copied.
        /// </summary>
        public clsUserProfileBag Bag { get; } = bag;
    }
}
