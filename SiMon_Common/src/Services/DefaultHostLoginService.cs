/*
 * Builds host logins from a router address, router port and host port fixed at construction. The
 * main GetLogin turns seconds into milliseconds (10 becomes 10000) and passes a fixed login name.
 * The other two overloads create a throwaway service with either the router settings or the host
 * port replaced and delegate to it, leaving this instance unchanged.
 */
namespace SiMon_Common.Services;

public class DefaultHostLoginService : SiMon_Common.Interfaces.Services.IHostLoginService
{
    private readonly string _RouterURL;
    private readonly int _RouterPort;
    private readonly int _HostPort;

    public DefaultHostLoginService(string routerURL, int routerPort, int hostPort)
    {
        _RouterURL = routerURL;
        _RouterPort = routerPort;
        _HostPort = hostPort;
    }

    public GalreRio.IHostLogin GetLogin(bool sendNotifications = true, int waitingTimeInSeconds = 10)
    {
        int waitingTimeInMilliSeconds = waitingTimeInSeconds * 1000;
        return new GalreRio.clsHostLogin(_RouterURL, _RouterPort,
            _HostPort, sendNotifications, waitingTimeInMilliSeconds, "SiMonHostLogin");
    }

    /// <summary>
    /// Keeps this instance's host port; only the router URL and port change.
    /// </summary>
    public GalreRio.IHostLogin GetLogin(int routerPort, string routerUrl = "router.hostgateway.example", bool sendNotifications = true, int waitingTimeInSeconds = 10)
    {
        DefaultHostLoginService loginHelperService = new DefaultHostLoginService(routerUrl, routerPort, _HostPort);
        return loginHelperService.GetLogin(sendNotifications, waitingTimeInSeconds);
    }

    public GalreRio.IHostLogin GetLogin(int hostPort, bool sendNotifications = true, int waitingTimeInSeconds = 10)
    {
        DefaultHostLoginService loginHelperService = new DefaultHostLoginService(_RouterURL, _RouterPort, hostPort);
        return loginHelperService.GetLogin(sendNotifications, waitingTimeInSeconds);
    }
}
