namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Marks a class as a message sent through the messenger.
    /// </summary>
    public interface IMessage
    {
    }
}
