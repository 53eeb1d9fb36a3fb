using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using SiMon_Classes;

namespace SiMon_Common.Messages;

//This message is a request message, which instructs the window receiving the message to
// register the login attempt.
public class RegisterUserLoginAttemptMessage(clsUserProfile profile)
    : RequestMessage<bool>, IMessage
{
    /// <summary>
    /// Replied to with a bool. The profile is held by reference.
    /// </summary>
    public clsUserProfile? Profile { get; } = profile;
}
