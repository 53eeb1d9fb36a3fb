using System;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Timer abstraction; Tick fires only between Start and Stop.
/// </summary>
public interface IDispatcherTimer
{
    /// <summary>
    /// Gets a value indicating whether this <see cref="IDispatcherTimer"/> is enabled.
    /// A DispatcherTimer raises the Tick event between the time the Start() - method 
    /// has been called and the time the Stop() - method has been called.
    /// </summary>
    bool IsEnabled { get; }

    /// <summary>
    /// Gets or sets the Timespan in between timer ticks.
    /// </summary>
    TimeSpan Interval { get; set; }

    /// <summary>
    /// Occurs when the <see cref="IDispatcherTimer"/> is triggered.
    /// </summary>
    event EventHandler? Tick;

    /// <summary>
    /// Starts the <see cref="IDispatcherTimer"/>.
    /// </summary>
    void Start();

    /// <summary>
    /// Stops the <see cref="IDispatcherTimer"/>.
    /// </summary>
    void Stop();
}
