using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using SiMon_Classes;

namespace SiMon_Common.Messages
{
    //This message is a request message, which instructs the window receiving the message to
    // open the profile settings dialog
    public class OpenProfileSettingsWindowMessage(clsUserProfile profile)
        : RequestMessage<bool>, IMessage
    {
        /// <summary>
        /// Replied to with a bool. The profile object itself is passed, not a copy.
        /// </summary>
        public clsUserProfile Profile { get; } = profile;
    }
}
