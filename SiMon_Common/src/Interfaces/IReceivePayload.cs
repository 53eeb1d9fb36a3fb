namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Synchronous payload hand-off; the payload is untyped, so implementers check its type
    /// themselves.
    /// </summary>
    public interface IReceivePayload
    {
        /// <summary>
        /// Tells the implementing class to receive and handle the passed payload.
        /// </summary>
        /// <param name="payload"></param>
        void Receive(object payload);
    }
}
