/*
 * Implements IDispatcherService over the WPF Dispatcher and hands out DispatcherTimers wrapped
 * behind IDispatcherTimer, so callers use no WPF types.
 */
using SiMon_Common.Interfaces.Services;
using System.Windows;
using System.Windows.Threading;

namespace SiMon_CommonControls.WPF.Services;

/// <summary>
/// Runs work on the dispatcher of the application's UI thread; its timers tick on that thread.
/// </summary>
public class WindowsDispatcherService : IDispatcherService
{
    /// <summary>
    /// Without a WPF Application the calling thread's dispatcher is used instead.
    /// </summary>
    private static Dispatcher UIDispatcher => Application.Current?.Dispatcher ?? Dispatcher.CurrentDispatcher;

    /// <summary>
    /// Queues the callback and returns at once, whereas Invoke blocks until the callback has run.
    /// </summary>
    public Task InvokeAsync(Action callback) => UIDispatcher.InvokeAsync(callback).Task;

    public void Invoke(Action callback) => UIDispatcher.Invoke(callback);

    /// <summary>
    /// The timer is bound to the UI dispatcher when it is created, so Tick runs on the UI thread
    /// whichever thread asked for the timer.
    /// </summary>
    public IDispatcherTimer GetDispatcherTimer() => new WindowsDispatcherTimer(new DispatcherTimer(DispatcherPriority.Normal, UIDispatcher));

    private class WindowsDispatcherTimer : IDispatcherTimer
    {
        private readonly DispatcherTimer _Timer;

        public WindowsDispatcherTimer(DispatcherTimer timer)
        {
            _Timer = timer;
            // Re-raises the tick with the wrapper as sender, so subscribers see their
            // IDispatcherTimer rather than the inner DispatcherTimer.
            _Timer.Tick += (_, e) => Tick?.Invoke(this, e);
        }

        public bool IsEnabled => _Timer.IsEnabled;
        public TimeSpan Interval { get => _Timer.Interval; set => _Timer.Interval = value; }
        public event EventHandler? Tick;
        public void Start() => _Timer.Start();
        public void Stop() => _Timer.Stop();
    }
}
