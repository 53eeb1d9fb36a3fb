/*
 * Extends the service contract with WebSocket client state: its id, socket, subscriptions, partner
 * network settings, connection metadata, and sending of text or JSON.
 */
using System;
using System.Collections.Generic;
using System.Net.Sockets;
using WebSockets.Common;
using WebSockets.Common.Events;
using Newtonsoft.Json.Linq;

namespace WebSockets.Server
{
	public interface IWebSocketService : IService
	{
		string ClientId { get; }

		TcpClient TcpClient { get; }

		List<string> Subscriptions { get; }
		List<string> PartnerAllowedSourceNetworks { get; }
		bool PartnerPunchthroughEnabled { get; }

		#region New connection related properties

		DateTime ConnectTimeStamp { get; }

		string Network { get; set; }

		bool IsHost { get; set; }

		enumSimonTyp SimonClientType { get; set; }

		#endregion

		/// <summary>
		/// Sends a JObject to the client.
		/// </summary>
        void SendJObjectAfterEncryption(JObject input);

		/// <summary>
		/// The flag tells the sender whether the text is already encrypted.
		/// </summary>
		void Send(string text, bool alreadyEncrypted);

    }
}
