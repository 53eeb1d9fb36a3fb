using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to instruct the mainviewmodel to show the local host window
public record ShowLocalHostWindowMessage : IMessage;
