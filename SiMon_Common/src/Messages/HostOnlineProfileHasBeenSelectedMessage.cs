namespace SiMon_Common.Messages;

//Message is used to inform, that an online profile for the host has been selected
// Usually used by the views / viewmodels
public record HostOnlineProfileHasBeenSelectedMessage(UserLoginAttemptMessage LoginAttempt);
