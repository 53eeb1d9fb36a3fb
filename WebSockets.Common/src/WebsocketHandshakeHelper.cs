/*
 * Parses custom fields from an HTTP handshake header into a WebSocketBase object, with one method
 * for each side of the connection. Both methods read the header from the stream unless one is
 * passed in. The client side takes a service ID and a key seed from the header it receives. The
 * server side takes network, host role, subscriptions and allowed cross networks, and checks
 * whether key exchange is offered. If it is, the server generates the seed itself. On either side
 * a nonzero seed creates a CryptClient from CryptSingleton.getNewParameteredInstance.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace WebSockets.Common
{
	public class WebsocketHandshakeHelper
	{

		public static void ClientReadHandshakeInfo(WebSocketBase myWebsocketObj, Stream stream, string optionalHeader = "")
		{
			string header = optionalHeader;

			// A header the caller has already read can be passed in, so the stream is not read a
			// second time.
			if (String.IsNullOrWhiteSpace(header)) {
				header = HttpHelper.ReadHttpHeader(stream);
			}


			string WebSocketServiceID = GetValue(header, "WebSocketServiceID: (.*)");
			myWebsocketObj.WebSocketServiceID = WebSocketServiceID;

			//other partner Parameters
			string SplitMessageViable = GetValue(header, "SplitMessageViable: (.*)");
			// TryParse writes false or 0 when a field is missing or invalid, overwriting any
			// earlier value.
			bool.TryParse(SplitMessageViable, out myWebsocketObj._partnerSplitMessageViable);

			string SimonProtokollVersion = GetValue(header, "SiMonProtocolVersion: (.*)");
			double.TryParse(SimonProtokollVersion, out myWebsocketObj._partnerWebsocketVersion);

			string SimonPunchthroughenabled = GetValue(header, "SiMonPunchthroughEnabled: (.*)");
			bool.TryParse(SimonPunchthroughenabled, out myWebsocketObj._partnerpunchthroughenabled);

			string myParnerKeySeed = GetValue(header, "KeyInformation: (.*)");
			
			// A missing or unparsable seed parses to 0, which leaves key exchange unset on this
			// side.
			int.TryParse(myParnerKeySeed, out myWebsocketObj._partnerKeySeed);
			if (myWebsocketObj._partnerKeySeed!=0)
			{
				myWebsocketObj._partnerkeyexchangeenabled = true;
				myWebsocketObj.CryptClient = CryptSingleton.getNewParameteredInstance(myWebsocketObj._partnerKeySeed);
			}
		}

		public static void ServerReadHandshakeInfo(WebSocketBase myWebsocketObj, Stream stream, string optionalHeader = "") {
			string header = optionalHeader;

			if (String.IsNullOrWhiteSpace(header)) {
				header = HttpHelper.ReadHttpHeader(stream);
			}

			string myNetwork = GetValue(header, "Network: (.*)");
			myWebsocketObj.Network = myNetwork;
			
			string myIsHost = GetValue(header, "IsHost: (.*)");
			// Any value other than a parsable "true" makes the partner a Viewer.
			bool.TryParse(myIsHost, out myWebsocketObj.IsHost);
			if (myWebsocketObj.IsHost) {
				myWebsocketObj.mySimonClientTyp = WebSockets.Common.enumSimonTyp.Host;
			}
			else {
				myWebsocketObj.mySimonClientTyp = WebSockets.Common.enumSimonTyp.Viewer;
			}

			
			string mySubscription = GetValue(header, "Subscriptions: (.*)");
			// A missing Subscriptions field still adds one empty entry, because splitting an empty
			// string yields one empty element.
			myWebsocketObj.Subscriptions.AddRange(mySubscription.Split(new string[] { "," }, StringSplitOptions.None));


			string SplitMessageViable = GetValue(header, "SplitMessageViable: (.*)");
			bool.TryParse(SplitMessageViable, out myWebsocketObj._partnerSplitMessageViable);

			string SimonProtokollVersion = GetValue(header, "SiMonProtocolVersion: (.*)");
			double.TryParse(SimonProtokollVersion, out myWebsocketObj._partnerWebsocketVersion);

			string SimonPunchthroughenabled = GetValue(header, "SiMonPunchthroughEnabled: (.*)");
			bool.TryParse(SimonPunchthroughenabled, out myWebsocketObj._partnerpunchthroughenabled);

			string SimonAllowedCrossNetworks = GetValue(header, "SiMonAllowedCrossNetworks: (.*)");
			string SimonNetworkIndex_Wildcard = "*";
			string SimonNetworkIndex_Deactivated = "^";
			// No field means every network is allowed, recorded as the wildcard "*".
			if (String.IsNullOrEmpty(SimonAllowedCrossNetworks)) {
				myWebsocketObj._partnerallowedsourcenetworks.Add(SimonNetworkIndex_Wildcard);
			}
			else {
				if (SimonAllowedCrossNetworks== SimonNetworkIndex_Deactivated) {
					//this network index prevents any punchtrough from or to this client
				}
				else {
					// Example: "a|b||c" adds a, b and c; empty pieces are dropped.
					string[] tempNetworkList = SimonAllowedCrossNetworks.Split(new String[] { "|" }, StringSplitOptions.RemoveEmptyEntries);
					myWebsocketObj._partnerallowedsourcenetworks.AddRange(tempNetworkList);
				}
			}

			string partnerkeyexchangeenabled = GetValue(header, "KeyExchangeViable: (.*)");
			bool.TryParse(partnerkeyexchangeenabled, out myWebsocketObj._partnerkeyexchangeenabled);

			if (myWebsocketObj._partnerkeyexchangeenabled)
			{
				// The server creates the seed here, while the client reads its seed from the
				// header.
				myWebsocketObj._partnerKeySeed = GetRandomKeySeed();
				myWebsocketObj.CryptClient = CryptSingleton.getNewParameteredInstance(myWebsocketObj._partnerKeySeed);
			}
		}

		/// <summary>
		/// Masking the sign bit gives a value from 0 to int.MaxValue. 0 and int.MaxValue are drawn
		/// again, so the seed is never 0, the value the client side reads as no key.
		/// </summary>
		private static int GetRandomKeySeed()
		{
			using (var rng = System.Security.Cryptography.RandomNumberGenerator.Create())
			{
				var buffer = new byte[4];
				int value;
				do
				{
					rng.GetBytes(buffer);
					value = BitConverter.ToInt32(buffer, 0) & int.MaxValue;
				} while (value == 0 || value == int.MaxValue);
				return value;
			}
		}

		/// <summary>
		/// "." does not match a newline, so the group captures up to the end of the line, and Trim
		/// removes the trailing \r. For example, "IsHost: true\r\n" gives "true". The match is
		/// case-sensitive and only the first one counts. No match gives an empty string.
		/// </summary>
		private static string GetValue(string header, string regexPattern)
		{
			var regex = new Regex(regexPattern);
			return regex.Match(header).Groups[1].Value.Trim();
		}

	}
}
