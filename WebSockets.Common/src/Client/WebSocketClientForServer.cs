using System;
using WebSockets.Common;

namespace WebSockets.Client
{
	/// <summary>
	/// Dials the partner like a client (punch-through: both sides dial each other at once), but takes the server's part
	/// of the handshake and the framing there, since the partner is a WebSocketClient.
	/// </summary>
	public class WebSocketClientForServer : WebSocketClient
	{
		public WebSocketClientForServer(bool noDelay, IWebSocketLogger logger) : base(noDelay, logger)
		{
		}

		public void OpenBlocking(Uri uri, string network, bool isHost, bool punchthroughEnabled, string localIP, string localPort)
		{
			Connect(uri, network, isHost, localIP, localPort);
			WebSocketServiceID = Guid.NewGuid().ToString();
			_Header = HttpHelper.ReadHttpHeader(_Stream);
			WebsocketHandshakeHelper.ServerReadHandshakeInfo(this, _Stream, _Header);
			PerformHandshake(_Stream, false);
			Run(false);
		}
	}
}
