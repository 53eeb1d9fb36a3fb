/*
 * Toast text with a lifetime in milliseconds, which defaults to 3000, or three seconds.
 */
namespace SiMon_Common.Models;

public class Toast
{
    public string Message { get; }
    public long LifetimeInMS { get; }

    public Toast(string message, long lifetimeInMS = 3000)
    {
        Message = message;
        LifetimeInMS = lifetimeInMS;
    }

}
