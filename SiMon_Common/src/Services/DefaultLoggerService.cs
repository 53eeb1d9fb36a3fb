/*
 * Adapts clsMainLogger to the ILogger interface: info and errors go to that logger, while debug
 * messages go only to the debugger output and never reach it.
 */
using SiMon_Classes;
using SiMon_Logging;

namespace SiMon_Common.Services;

public class DefaultLoggerService : SiMon_Classes.ILogger
{
    private readonly clsMainLogger _Logger;

    public DefaultLoggerService(clsMainLogger logger)
    {
        _Logger = logger;
    }

    public void LogDebug(string message)
    {
        System.Diagnostics.Debug.WriteLine(message);
    }

    public void LogError(Exception ex)
    {
        _Logger.LogError(ex);
    }

    public void LogInfo(string msg)
    {
        _Logger.LogInfo(msg);
    }
}
