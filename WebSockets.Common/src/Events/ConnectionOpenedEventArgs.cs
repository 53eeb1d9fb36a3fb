/*
 * Carries no data; raising the event alone signals that the connection can send.
 */
using System;

namespace WebSockets.Events
{
	public class ConnectionOpenedEventArgs : EventArgs
	{
	}
}
