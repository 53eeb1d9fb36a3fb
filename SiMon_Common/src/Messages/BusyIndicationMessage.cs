using CommunityToolkit.Mvvm.Messaging.Messages;

namespace SiMon_Common.Messages;

//Message is used to show a busy indication, if performing a longer tasks
// Usually used by the views 
public record BusyIndicationMessage(bool IsBusy, string Message);
