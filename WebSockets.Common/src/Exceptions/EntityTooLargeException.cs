/*
 * Thrown when an incoming websocket message would grow beyond its size limit.
 */
using System;

namespace WebSockets.Exceptions
{
	public class EntityTooLargeException : Exception
	{
		public EntityTooLargeException(string message) : base(message)
		{
		}
	}
}
