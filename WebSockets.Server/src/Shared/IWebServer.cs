/*
 * Declares a server that listens for connections and tracks the open ones. It raises events when
 * WebSocket clients open or close and when a text frame arrives, and it can try to close a given
 * connection.
 */
using System;
using System.Collections.Generic;
using System.Net;
using WebSockets.Common.Events;

namespace WebSockets.Server.Shared
{
	public interface IWebServer : IDisposable
	{
		string Id { get; }

		IEnumerable<IService> OpenConnections { get; }

		event EventHandler<WebSocketService> ClientConnectionClosed;

		event EventHandler<WebSocketService> ClientConnectionOpened;

		event EventHandler<TextEventArgs> NewTextFrame;

		int Listen();

		void Listen(int port, IPAddress myIP, string certFile = "", string certPassword = "");

        bool TryCloseConnection(WebSocketService connection);


    }
}
