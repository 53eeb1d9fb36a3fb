/*
 * Every admitted router service on every network sits in this list; the code that changes it locks
 * on the list itself.
 */
using System.Collections.Generic;

namespace WebSockets.Server
{
    internal static class SimonRouterOpenConnections
    {
        public static readonly List<SiMonRouterWebSocketService> OpenConnections = new List<SiMonRouterWebSocketService>();
    }
}
