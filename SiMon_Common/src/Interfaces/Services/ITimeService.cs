namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Source of the current time, replaceable in tests.
/// </summary>
public interface ITimeService
{
    DateTime GetCurrentTime();
}
