using System;

using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to show a busy indication, if performing a longer tasks
// Usually used by the views or viewmodels
public class BusyMessage(bool isBusy, string message = "", bool globalBusy = false, string localID = "")
    : IMessage
{
    /// <summary>
    /// A fresh Guid per instance, so two messages with equal content still have different IDs.
    /// </summary>
    public Guid ID { get; } = Guid.NewGuid();
    public bool IsBusy { get; } = isBusy;
    public string Message { get; } = message;
    //Indicates, if a "global" wating message is shown (e.g. a wait indicator covering the complete app)
    public bool IsGlobalBusy { get; } = globalBusy;
    public string LocalIdentifier { get; } = localID;
    //Inidicates, if this busy message can be cancelled
    public bool CanBeCancelled { get; private set; } = false;
    //An action to cancel the running task (if CanBeCancelled == true)
    public Action? CancelAction { get; private set; } = null;
    //Enables, displaying cancel buttons etc. in busy indications.
    //Do not cancel a task, if you can not handle the cancelling with cancelled = true at the end of the
    // task.
    public void SetCancellable(Action cancelAction)
    {
        // Once set, cancellability is never reset, so the message stays cancellable for its
        // lifetime.
        CanBeCancelled = true;
        CancelAction = cancelAction;
    }
}
