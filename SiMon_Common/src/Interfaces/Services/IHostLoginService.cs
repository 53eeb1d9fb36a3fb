using GalreRio;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Obtains a login handle for a running host simulation, either directly, through a router, or by
/// host port.
/// </summary>
public interface IHostLoginService
{
    /// <summary>
    /// Attempts to get a handle on the login object of the current host simon-simulation.
    /// Returns the login handle object.
    /// </summary>
    /// <param name="sendNotifications">Whether to send notifications to the user or not.</param>
    /// <param name="waitingTimeInSeconds">The time in second to wait for a response from the host after a connection has been created.</param>
    /// <returns></returns>
    IHostLogin GetLogin(bool sendNotifications = true, int waitingTimeInSeconds = 10);

    /// <summary>
    /// Attempts to get a handle on the login object of a running host simon-simulation, that
    /// uses the routers ip and port to connect.
    /// Returns the login handle object.
    /// </summary>
    /// <param name="routerPort">the router port the host is using</param>
    /// <param name="routerUrl">the router address the host is using</param>
    /// <param name="sendNotifications">Whether to send notifications to the user or not.</param>
    /// <param name="waitingTimeInSeconds">The time in second to wait for a response from the host after a connection has been created.</param>
    /// <returns></returns>
    IHostLogin GetLogin(int routerPort, string routerUrl = "router.example", bool sendNotifications = true,
        int waitingTimeInSeconds = 10);

    /// <summary>
    /// Attempts to get a handle on the login object of a running host simon-simulation identified by the
    /// ip and port it uses.
    /// Returns the login handle object.
    /// </summary>
    /// <param name="hostPort">the host port to use</param>
    /// <param name="sendNotifications">Whether to send notifications to the user or not.</param>
    /// <param name="waitingTimeInSeconds">The time in second to wait for a response from the host after a connection has been created.</param>
    /// <returns></returns>
    IHostLogin GetLogin(int hostPort, bool sendNotifications = true, int waitingTimeInSeconds = 10);
}
