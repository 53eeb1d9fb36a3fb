/*
 * Adapts a System.Timers.Timer to IDispatcherTimer by re-raising each Elapsed event as Tick, with
 * this wrapper as the sender. Elapsed fires on thread-pool threads, so Tick handlers do not run on
 * a UI thread.
 */
using SiMon_Common.Interfaces.Services;
using System;
using System.Timers;
using Timer = System.Timers.Timer;

namespace SiMon_Common.Services;

public class DefaultDispatcherTimerWrapper : IDispatcherTimer
{
    public DefaultDispatcherTimerWrapper()
    {
        _Timer = new Timer();
        _Timer.Elapsed += TimerCallback;
    }

    public bool IsEnabled => _Timer.Enabled;

    public TimeSpan Interval
    {
        get => TimeSpan.FromMilliseconds(_Timer.Interval);
        // The interval must be positive; System.Timers.Timer rejects zero or negative milliseconds
        // with an ArgumentException.
        set => _Timer.Interval = value.TotalMilliseconds;
    }

    public event EventHandler? Tick;

    public void Start()
    {
        _Timer.Start();
    }

    public void Stop()
    {
        _Timer.Stop();
    }

    private readonly Timer _Timer;

    private void TimerCallback(object? sender, ElapsedEventArgs e)
    {
        Tick?.Invoke(this, EventArgs.Empty);
    }
}
