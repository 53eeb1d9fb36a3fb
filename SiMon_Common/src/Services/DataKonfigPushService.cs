/*
 * Sends a datakonfig value to clients through the websocket sender. The datakonfig is passed in
 * directly or looked up by name in the cache, and each push writes a trace line. Any exception is
 * logged through the logger and not rethrown, so callers never see a failed push.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using GalreRio;
using System.Diagnostics;

namespace SiMon_Common.Services;

public class DataKonfigPushService : IDataKonfigPushService
{
    private readonly IWebsocketSender _WebsocketSender;
    private readonly clsCacheBase _Cache;
    private readonly ILogger _Logger;

    public DataKonfigPushService(clsCacheBase cache, IWebsocketSender websocketSender, ILogger logger)
    {
        _WebsocketSender = websocketSender;
        _Cache = cache;
        _Logger = logger;
    }

    public void PushDataKonfigValue(clsDataKonfig dataKonfig, object value)
    {
        try
        {
            var strValue = value.ToString();

            // Check if it is a numeric value
            if (dataKonfig.valuetyp == clsDataKonfig.DataKonfigTyp._Numeric && double.TryParse(strValue, out var numericVal))
            {
                // A numeric datakonfig whose text parses as a double is sent as a double: 42 gives
                // "42" and then 42.0. Text that does not parse, such as "n/a", falls through to
                // the string overload.
                _WebsocketSender.PostDKToWebsocket(dataKonfig, numericVal, "");
            }
            else
            {
                _WebsocketSender.PostDKToWebsocket(dataKonfig, value.ToString(), "");
            }

            Trace.TraceInformation(
                $"Pushed value '{value.ToString().Truncate(50, "")}' for datakonfig {dataKonfig.sName}");
        }
        catch (Exception exc)
        {
            _Logger.LogError(exc);
        }
    }

    public void PushDataKonfigValue(string dkSName, object value)
    {
        try
        {
            // A missing name only writes a trace warning and returns, sending nothing.
            if (!_Cache.NewDKCacheDictionary.TryGetValue(dkSName, out var dk))
            {
                Trace.TraceWarning($"Dk {dkSName} not found");
                return;
            }

            PushDataKonfigValue(dk, value);
        }
        catch (Exception exc)
        {
            _Logger.LogError(exc);
        }
    }
}
