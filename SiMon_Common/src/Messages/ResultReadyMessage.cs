using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to Confirm the receiving of a result, which was expected through 
// a request message before
public class ResultReadyMessage(object? result) : IMessage
{    
    /// <summary>
    /// May be null, and receivers must know the expected type to cast it.
    /// </summary>
    public object? Result { get; } = result;
}
