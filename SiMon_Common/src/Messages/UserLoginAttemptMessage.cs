using GalreRio;
using SiMon_Classes;
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to pass on the outcome of a login attempt: whether it succeeded, the resulting
// websocket of the host connection and the profile that was logged in.
public record UserLoginAttemptMessage(bool WasSuccessful, IWebsocket? ResultingSocket, clsUserProfile? Profile) : IMessage;
