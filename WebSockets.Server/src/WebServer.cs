/*
 * Accepts TCP clients on one background thread and handles each client on a background thread of
 * its own. Per client it adds optional TLS, reads the HTTP header, classifies it as websocket,
 * plain HTTP or unknown, and hands it to a service from the factory. Admitted services sit in
 * _openConnections with a cancellation source while Respond runs, so TryCloseConnection and
 * Dispose can cancel them from other threads. Websocket services also have their frames, opening
 * and closing raised as this server's events. Listen must run before anything is accepted.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text.RegularExpressions;
using System.Threading;
using WebSockets.Common;
using WebSockets.Common.Events;
using WebSockets.Server.Shared;

namespace WebSockets.Server
{
	/// <summary>
	/// Accepts connections, reads each one's header and lets the service the factory makes for it answer.
	/// </summary>
	public class WebServer : IWebServer
	{
		private readonly IWebServiceFactory _serviceFactory;
		private readonly IWebSocketLogger _logger;
		/// <summary>
		/// This map is shared by the client threads and outside callers, and every access to it
		/// takes a lock on it.
		/// </summary>
		private readonly Dictionary<IService, ServiceData> _openConnections = new Dictionary<IService, ServiceData>();
		private TcpListener _listener;
		private X509Certificate2 _certificate;

		public string Id { get; } = Guid.NewGuid().ToString();

		public IEnumerable<IService> OpenConnections
		{
			// A copy is returned so callers can enumerate it while connections come and go.
			get { lock (_openConnections) return _openConnections.Keys.ToList(); }
		}

		public event EventHandler<WebSocketService> ClientConnectionClosed;
		public event EventHandler<WebSocketService> ClientConnectionOpened;
		public event EventHandler<TextEventArgs> NewTextFrame;

		public WebServer(IWebServiceFactory serviceFactory, IWebSocketLogger logger)
		{
			_serviceFactory = serviceFactory;
			_logger = logger;
		}

		/// <summary>
		/// Listens on a free port of the loopback address and returns it.
		/// </summary>
		public int Listen()
		{
			// Port 0 lets the OS pick a free port, and the listener's bound endpoint reports which
			// one it picked.
			Listen(0, IPAddress.Loopback);
			return ((IPEndPoint)_listener.LocalEndpoint).Port;
		}

		public void Listen(int port, IPAddress myIP, string certFile = "", string certPassword = "")
		{
			if (!string.IsNullOrEmpty(certFile))
			{
				_certificate = X509CertificateLoader.LoadPkcs12FromFile(certFile, certPassword);
			}
			_listener = new TcpListener(myIP, port);
			_listener.Start();
			_logger.Information("Server started listening on {0}", _listener.LocalEndpoint);
			// Accepting happens off the caller's thread, and background threads do not keep the
			// process alive.
			new Thread(AcceptLoop) { IsBackground = true }.Start();
		}

		private void AcceptLoop()
		{
			try
			{
				while (true)
				{
					var tcpClient = _listener.AcceptTcpClient();
					new Thread(() => HandleClient(tcpClient)) { IsBackground = true }.Start();
				}
			}
			catch (Exception e) when (e is SocketException || e is ObjectDisposedException)
			{
				// Stop in Dispose makes the blocked AcceptTcpClient throw, which ends the loop
				// here.
				_logger.Information("Server stopped listening");
			}
		}

		private void HandleClient(TcpClient tcpClient)
		{
			IService service = null;
			try
			{
				Stream stream = tcpClient.GetStream();
				if (_certificate != null)
				{
					var sslStream = new SslStream(stream, false);
					sslStream.AuthenticateAsServer(_certificate);
					stream = sslStream;
				}

				var header = HttpHelper.ReadHttpHeader(stream);
				var path = Regex.Match(header, @"^GET (\S+) HTTP").Groups[1].Value;
				// A header with a line starting 'Upgrade: websocket' is a websocket whatever its
				// path. Otherwise a 'GET /x HTTP' request line makes it Http, and anything else,
				// such as a POST, is Unknown.
				var connectionType = Regex.IsMatch(header, "^Upgrade: websocket", RegexOptions.IgnoreCase | RegexOptions.Multiline) ? ConnectionType.WebSocket
					: path.Length > 0 ? ConnectionType.Http : ConnectionType.Unknown;

				service = _serviceFactory.CreateInstance(new ConnectionDetails(stream, tcpClient, path, connectionType, header));
				if (!service.CanConnect())
				{
					service.Refuse();
					return;
				}

				var serviceData = new ServiceData(service.Id, new CancellationTokenSource());
				// Only services that pass CanConnect are registered, so refused ones can never be
				// cancelled through this map.
				lock (_openConnections) _openConnections.Add(service, serviceData);
				var webSocketService = service as WebSocketService;
				if (webSocketService != null)
				{
					webSocketService.MyReceived += (sender, e) => NewTextFrame?.Invoke(sender, e);
					ClientConnectionOpened?.Invoke(this, webSocketService);
				}

				// This call blocks the client thread for the life of the connection.
				service.Respond(serviceData.CancellationTokenSource.Token);

				if (webSocketService != null)
				{
					ClientConnectionClosed?.Invoke(this, webSocketService);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
			}
			finally
			{
				// This runs on every exit, including refusal and exceptions. The entry and its
				// token source are dropped before the service and the socket are closed.
				if (service != null)
				{
					lock (_openConnections)
					{
						if (_openConnections.Remove(service, out var serviceData)) serviceData.Dispose();
					}
					service.Dispose();
				}
				tcpClient.Close();
			}
		}

		public bool TryCloseConnection(WebSocketService connection)
		{
			lock (_openConnections)
			{
				if (!_openConnections.TryGetValue(connection, out var serviceData)) return false;
				serviceData.CancellationTokenSource.Cancel();
				return true;
			}
		}

		public void Dispose()
		{
			_listener?.Stop();
			lock (_openConnections)
			{
				foreach (var serviceData in _openConnections.Values) serviceData.CancellationTokenSource.Cancel();
			}
		}
	}
}
