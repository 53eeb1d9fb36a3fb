/*
 * Construction fills the base class's stream, header and id fields and parses the partner's
 * handshake values, so the Partner properties are set before the server calls CanConnect. Respond
 * hands stream, socket and token to the overridden OpenBlocking, which answers the handshake
 * before the base loop starts. Refuse answers it with the refusal flag set instead. Id and
 * ClientId both return the same generated string.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using WebSockets.Common;
using WebSockets.Common.Events;

namespace WebSockets.Server
{
	/// <summary>
	/// Server side of one websocket connection: reads the partner's handshake values on creation, answers the handshake
	/// when it responds and then reads frames until the connection ends.
	/// </summary>
	public class WebSocketService : WebSocketBase, IWebSocketService
	{
		protected readonly IWebSocketLogger _logger;
		protected readonly TcpClient _TcpClient;
		protected readonly string _UID = Guid.NewGuid().ToString();

		/// <summary>
		/// Raised by subclasses (onMyReceived) with what they parsed from a frame; the WebServer passes it on as NewTextFrame.
		/// </summary>
		public event EventHandler<TextEventArgs> MyReceived;

		public string Id => _UID;
		public string ClientId => _UID;
		public TcpClient TcpClient => _TcpClient;
		public DateTime ConnectTimeStamp { get; } = DateTime.Now;
		/// <summary>
		/// This is an explicit implementation, so the interface's IsHost reads and writes the
		/// inherited IsHost.
		/// </summary>
		bool IWebSocketService.IsHost { get => IsHost; set => IsHost = value; }
		public enumSimonTyp SimonClientType { get => mySimonClientTyp; set => mySimonClientTyp = value; }
		public List<string> PartnerAllowedSourceNetworks => _partnerallowedsourcenetworks;
		public bool PartnerPunchthroughEnabled => _partnerpunchthroughenabled;

		public WebSocketService(ConnectionDetails connectionDetails, IWebSocketLogger logger)
			: this(connectionDetails.Stream, connectionDetails.TcpClient, connectionDetails.Header, connectionDetails.NoDelay, logger)
		{
		}

		public WebSocketService(Stream stream, TcpClient tcpClient, string header, bool noDelay, IWebSocketLogger logger)
		{
			_Stream = stream;
			_TcpClient = tcpClient;
			_Header = header;
			_logger = logger;
			// The delay setting is applied to the socket before any handshake bytes are written.
			_TcpClient.NoDelay = noDelay;
			WebSocketServiceID = _UID;
			WebsocketHandshakeHelper.ServerReadHandshakeInfo(this, stream, header);
		}

		public virtual void Respond()
		{
			Respond(CancellationToken.None);
		}

		public virtual void Respond(CancellationToken token)
		{
			OpenBlocking(_Stream, _TcpClient.Client, false, token);
		}

		public virtual bool CanConnect()
		{
			return true;
		}

		public virtual void Refuse()
		{
			PerformHandshake(_Stream, true);
		}

		public virtual string GetFullServiceInformation()
		{
			return GetServiceInformation();
		}

		public virtual string GetServiceInformation()
		{
			return "id: " + _UID;
		}

		protected override void OpenBlocking(Stream stream, Socket socket, bool isClient, CancellationToken token)
		{
			// The handshake reply goes out first, and only after it does the base class take over
			// the stream, with isClient false as Respond passes it.
			PerformHandshake(stream, false);
			base.OpenBlocking(stream, socket, isClient, token);
		}

		protected static object ValueOrDefault(object value, object defaultValue)
		{
			return value ?? defaultValue;
		}

		protected void onMyReceived(TextEventArgs e)
		{
			MyReceived?.Invoke(this, e);
		}

		public override void Dispose()
		{
			// Base disposal comes first and then the TCP client is closed; WebServer's finally
			// block closes the client again afterward.
			base.Dispose();
			_TcpClient.Close();
		}
	}
}
