using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//This message is a window-local message which is used to inform windows
// about resources having been saved.
public class ResourcesHaveBeenSavedMessage : IMessage
{}
