using SiMon_Classes;

namespace SiMon_Common.Messages;

//Message to indicate, that the hoststatus of a certain host has changed.
// Usually used by the views / viewmodels 
public record HostStatusChangeMessage(HostInstanceStatus OldStatus, HostInstanceStatus NewStatus);
