using System;
using System.Threading.Tasks;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Marshals work onto the UI thread and hands out timers bound to it.
/// </summary>
public interface IDispatcherService
{
    /// <summary>
    /// Executes the given action on the UI thread. Returns asynchronously.
    /// </summary>
    Task InvokeAsync(Action callback);

    /// <summary>
    /// Executes the given action on the UI thread.
    /// </summary>
    void Invoke(Action callback);

    /// <summary>
    /// Returns a new instance of a timer, which takes the dispatcher of the UI thread.
    /// </summary>
    /// <returns></returns>
    IDispatcherTimer GetDispatcherTimer();
}
