/*
 * Runs callbacks without any UI dispatcher: Invoke runs them synchronously on the calling thread,
 * and InvokeAsync runs them on a thread-pool thread through Task.Run.
 */
using SiMon_Common.Interfaces.Services;
using System;
using System.Threading.Tasks;

namespace SiMon_Common.Services;

public class DefaultDispatcherService : IDispatcherService
{
    public IDispatcherTimer GetDispatcherTimer()
    {
        return new DefaultDispatcherTimerWrapper();
    }

    public void Invoke(Action callback)
    {
        callback.Invoke();
    }

    public async Task InvokeAsync(Action callback)
    {
        await Task.Run(callback);
    }
}
