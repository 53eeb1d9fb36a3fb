using CommunityToolkit.Mvvm.Messaging.Messages;

namespace SiMon_Common.Messages;

//This message is a request message, which instructs the window receiving the message
// to send back the current macrocode
public class RequestCurrentMacroCodeMessage : RequestMessage<string> { }
