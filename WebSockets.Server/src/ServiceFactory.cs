using System.IO;
using System.Reflection;
using WebSockets.Common;
using WebSockets.Server.Http;

namespace WebSockets.Server
{
    /// <summary>
    ///     Default implementation of the <see cref="IWebServiceFactory" />.
    /// </summary>
    public class ServiceFactory : IWebServiceFactory
    {
        private readonly IWebSocketLogger _logger;
        private readonly string _webRoot;

        /// <summary>
        ///     Resolves the web-root. This is the base directory for all static web-resources.
        /// </summary>
        /// <returns>Returns a relative or absolute path.</returns>
        private string GetWebRoot()
        {
            if (!string.IsNullOrWhiteSpace(_webRoot) && Directory.Exists(_webRoot))
            {
                return _webRoot;
            }

            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        /// <summary>
        ///     The default constructor. Needs a web-root and an <see cref="IWebSocketLogger" />.
        /// </summary>
        /// <param name="webRoot">
        ///     Base path for all static resources. If <c>null</c>, returns an empty string or contains only
        ///     whitespace, the web-root will default to the current application path.
        /// </param>
        /// <param name="logger">The logger, which will be used by all <see cref="IService" /> implementations.</param>
        public ServiceFactory(string webRoot, IWebSocketLogger logger)
        {
            _logger = logger;
            _webRoot = string.IsNullOrWhiteSpace(webRoot) ? GetWebRoot() : webRoot;

            if (!Directory.Exists(_webRoot))
            {
                _logger.Warning("[Websocket] Web root not found: {0}", _webRoot);
            }
            else
            {
                _logger.Information("[Websocket] Web root: {0}", _webRoot);
            }
        }

        #region IWebServiceFactory Members

        /// <summary>
        ///     Returns new instances of <see cref="IService" />. If the <see cref="ConnectionDetails.ConnectionType" /> can not be
        ///     resolved, a <see cref="BadRequestService" /> will be returned.
        /// </summary>
        /// <param name="connectionDetails">
        ///     The <see cref="ConnectionDetails.ConnectionType" /> must be non-<c>null</c>, and there must be <b>one</b> bitflag
        ///     set.
        /// </param>
        /// <returns>
        ///     Returns new instances of <see cref="IService" />. For <see cref="WebSocketService" /> the TCP-connection will
        ///     be hold up and the protocol will remain open. For <see cref="HttpService" /> and <see cref="BadRequestService" /> the
        ///     instance will die once a response is sent.
        /// </returns>
        public IService CreateInstance(ConnectionDetails connectionDetails)
        {

            switch (connectionDetails.ConnectionType)
            {
                case ConnectionType.WebSocket:
                    if (connectionDetails.Path == "/router")
                    {
                        return new SiMonRouterWebSocketService(connectionDetails, _logger);
                    }
                    if (connectionDetails.Path == "/simon")
                    {
                        return new SimonWebSocketService(connectionDetails.Stream, connectionDetails.TcpClient, connectionDetails.Header, _logger);
                    }
                    break;
                case ConnectionType.Http:
                    return new HttpService(connectionDetails.Stream, connectionDetails.Path, _webRoot, _logger);
            }

            return new BadRequestService(connectionDetails.Stream, connectionDetails.Header, _logger);
        }

        #endregion
    }
}
#pragma warning restore CS1591
