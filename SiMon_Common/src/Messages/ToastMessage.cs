using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to instruct the app to show a toastline in the window
// Usually used by the views / viewmodels
public class ToastMessage(bool show, string message = "") : IMessage
{
    public bool Show { get; } = show;
    /// <summary>
    /// Message defaults to empty, so a call with only Show needs no text.
    /// </summary>
    public string Message { get; } = message;
}
