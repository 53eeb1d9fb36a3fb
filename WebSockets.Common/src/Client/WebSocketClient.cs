/*
 * Opens an IPv4 TCP connection, optionally from a fixed local address and port, sends the HTTP
 * upgrade request with SiMon's extra headers, then runs WebSocketBase's frame loop on the calling
 * thread. WebSocketClientForServer reuses Connect and Run but takes the other side of the
 * handshake. Run raises ConnectionClosed whenever the frame loop ends, also when it ends with an
 * exception.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Threading;
using WebSockets.Common;
using WebSockets.Events;

namespace WebSockets.Client
{
	/// <summary>
	/// Client side of a connection: dials the uri (from a given local endpoint for punch-through), sends the handshake
	/// with this side's values, offers key exchange, then reads frames until the connection ends.
	/// </summary>
	public class WebSocketClient : WebSocketBase
	{
		/// <summary>
		/// Copied into TcpClient.NoDelay, which turns off Nagle batching of small writes.
		/// </summary>
		protected readonly bool _noDelay;
		protected readonly IWebSocketLogger _logger;
		public TcpClient _tcpClient;

		public event EventHandler<ConnectionOpenedEventArgs> ConnectionOpened;
		public event EventHandler ConnectionClosed;

		public WebSocketClient(bool noDelay, IWebSocketLogger logger)
		{
			_noDelay = noDelay;
			_logger = logger;
		}

		/// <summary>
		/// Connects and blocks until the connection ends; ConnectionOpened is raised once it can send.
		/// </summary>
		public void OpenBlocking(Uri uri, string network, bool isHost, bool punchthroughEnabled, string localIP, string localPort, string allowedCrossNetworks)
		{
			// Connect sets Network, IsHost and _Stream, and the handshake below writes to that
			// stream.
			Connect(uri, network, isHost, localIP, localPort);
			// The Sec-WebSocket-Key is 16 random bytes in base64; the extra headers tell the
			// server this side's network, role, protocol version and what it supports.
			HttpHelper.WriteHttpHeader("GET " + uri.PathAndQuery + " HTTP/1.1\r\nHost: " + uri.Authority + "\r\nUpgrade: websocket\r\nConnection: Upgrade"
				+ "\r\nSec-WebSocket-Key: " + Convert.ToBase64String(RandomNumberGenerator.GetBytes(16)) + "\r\nSec-WebSocket-Version: 13"
				+ "\r\nNetwork: " + network + "\r\nIsHost: " + isHost + "\r\nSplitMessageViable: true\r\nSiMonProtocolVersion: " + SiMonProtocolVersion
				+ "\r\nSiMonPunchthroughEnabled: " + punchthroughEnabled + "\r\nSiMonAllowedCrossNetworks: " + allowedCrossNetworks + "\r\nKeyExchangeViable: true", _Stream);

			var header = HttpHelper.ReadHttpHeader(_Stream);
			// Any status other than 101 closes the socket and throws with the status line, e.g.
			// "Websocket handshake refused: HTTP/1.1 403 Forbidden".
			if (!header.StartsWith("HTTP/1.1 101"))
			{
				_tcpClient.Close();
				throw new IOException("Websocket handshake refused: " + header.Split('\n')[0].Trim());
			}
			WebsocketHandshakeHelper.ClientReadHandshakeInfo(this, _Stream, header);
			// Blocks here until the connection ends.
			Run(true);
		}

		protected void Connect(Uri uri, string network, bool isHost, string localIP, string localPort)
		{
			Network = network;
			IsHost = isHost;
			_tcpClient = new TcpClient(AddressFamily.InterNetwork) { NoDelay = _noDelay };
			if (!string.IsNullOrEmpty(localIP))
			{
				// ReuseAddress lets the given local endpoint be bound even when another socket
				// already uses it; int.Parse throws when localPort isn't a number.
				_tcpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
				_tcpClient.Client.Bind(new IPEndPoint(IPAddress.Parse(localIP), int.Parse(localPort)));
			}
			// Throws SocketException when the partner can't be reached; nothing here retries.
			_tcpClient.Connect(uri.Host, uri.Port);
			_Stream = _tcpClient.GetStream();
		}

		protected void Run(bool isClient)
		{
			try
			{
				// No cancellation token is passed, so the loop ends only through a close frame, a
				// lost connection or disposal.
				OpenBlocking(_Stream, _tcpClient.Client, isClient, CancellationToken.None);
			}
			finally
			{
				_logger?.Information("Websocket connection to {0} closed", Network);
				ConnectionClosed?.Invoke(this, EventArgs.Empty);
			}
		}

		protected override void OnOpened()
		{
			ConnectionOpened?.Invoke(this, new ConnectionOpenedEventArgs());
		}

		public override void Dispose()
		{
			base.Dispose();
			// Closes the TCP client after the base has disposed the stream and the idle timer.
			_tcpClient?.Close();
		}
	}
}
