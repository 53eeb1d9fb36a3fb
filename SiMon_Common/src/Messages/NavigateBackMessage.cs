namespace SiMon_Common.Messages;

//Message instructs the main viewmodel to navigate back to the last page (if available)
public record NavigateBackMessage(object? Payload = null);
