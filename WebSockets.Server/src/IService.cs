/*
 * Declares the connection kinds and what each served connection provides: an id, responding with
 * or without a cancellation token, an admission check or refusal, and short or full text about the
 * service.
 */
using System;
using System.Net.Sockets;
using System.Threading;
using WebSockets.Common;
using WebSockets.Common.Events;

namespace WebSockets.Server
{
	public enum ConnectionType
	{
		/// <summary>
		/// Http
		/// </summary>
		Http,
		/// <summary>
		/// WebSocket
		/// </summary>
		WebSocket,
		/// <summary>
		/// Unknown
		/// </summary>
		Unknown,
	}

	public interface IService : IDisposable
	{
		string Id { get; }

		void Respond();

		void Respond(CancellationToken token);

		bool CanConnect();

		void Refuse();

		string GetFullServiceInformation();

		string GetServiceInformation();
	}
}
