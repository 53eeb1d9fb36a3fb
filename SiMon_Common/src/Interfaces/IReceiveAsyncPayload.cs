using System.Threading.Tasks;

namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Asynchronous counterpart to IReceivePayload; the returned bool reports whether the payload
    /// was accepted.
    /// </summary>
    public interface IReceiveAsyncPayload
    {
        /// <summary>
        /// Tells the implementing class to receive and handle an asynchronous passed string value.
        /// Returns true, if the value was accepted, otherwise false.
        /// </summary>
        /// <param name="payload"></param>
        Task<bool> ReceiveAsync(object payload);
    }
}
