using System.Net;
using System.Threading;
using SiMon_Logging;
using WebSockets.Common;
using WebSockets.Server;

// The router: relays between the host and the viewers of each network (/router) and serves static files.
// Usage: SiMonRouter [port] [webRoot]; runs until stopped (Ctrl+C).
var logger = new WebSocketLogger(new clsMainLogger(true, true, "SiMonRouter", clsMainLogger.LoggerPlatform.Serversystem, true, null));
var port = args.Length > 0 ? int.Parse(args[0]) : 80;
var server = new WebServer(new ServiceFactory(args.Length > 1 ? args[1] : null, logger), logger);
server.Listen(port, IPAddress.Any);
Thread.Sleep(Timeout.Infinite);
