/*
 * Holds the state of a four-step exchange between a client, a router and a host. The constructor
 * records the client's internal and external endpoints as step 1, SetStep2 adds the client ID,
 * SetStep3 adds the host's ID and endpoints, and SetStep4 only advances the step. Each step also
 * sets a direction value. Nothing enforces the order of the setters. The object is moved as XML
 * through the static Serialize and Deserialize helpers, and GetFormatedInfo renders it as text.
 */
using System;
using System.IO;
using System.Net;

using System.Xml;
using System.Xml.Serialization;

namespace WebSockets.Common.Punchthrough
{
	[Serializable]
	public class clsPunchThroughHelper
	{
		/// <summary>
		/// Produces five lines: the identifier with the step number, then the client's local and
		/// remote endpoints, then the host's. Fields that are unset print as empty text or 0.
		/// </summary>
		public string GetFormatedInfo() {
			string strRet = String.Format("Punchtrough:{0}{1} || {2}{3}", this.punchthroughGUID, Environment.NewLine, this.CurrentStep, Environment.NewLine);
			strRet = strRet + String.Format("Client: {0} locl:[{1}:{2}]{3}", this.ClientID, this.ClientInternalIP, this.ClientInternalPort, Environment.NewLine);
			strRet = strRet + String.Format("                   remt:[{0}:{1}]{2}", this.ClientExternalIP, this.ClientExternalPort, Environment.NewLine);

			strRet = strRet + String.Format("Host: {0} locl:[{1}:{2}]{3}", this.HostID, this.HostInternalIP, this.HostInternalPort, Environment.NewLine);
			strRet = strRet + String.Format("                 remt:[{0}:{1}]{2}", this.HostExternalIP, this.HostExternalPort, Environment.NewLine);

			return strRet;
		}
		public String Network { get; set; }

		public String punchthroughGUID { get; set; }
		
		public string ClientID { get; set; }
		
		public string HostID { get; set; }
		public string HostExternalIP { get; set; }
		public int HostExternalPort { get; set; }
		public string HostInternalIP { get; set; }
		public int HostInternalPort { get; set; }

		public string ClientExternalIP { get; set; }
		public int ClientExternalPort { get; set; }
		public string ClientInternalIP { get; set; }
		public int ClientInternalPort { get; set; }
		
		public int CurrentStep { get; set; }
		public enumPunchthroughInformationDirection CurrentInformationDirection { get; set; }

		/// <summary>
		/// XmlSerializer needs a public parameterless constructor to rebuild the object in
		/// Deserialize.
		/// </summary>
		public clsPunchThroughHelper()
		{
		}

		public clsPunchThroughHelper(String _network, IPEndPoint _internalClientEndpoint, IPEndPoint _externalClientEndpoint)
		{
			// Two 36-character GUID strings are joined, giving a 72-character identifier.
			this.punchthroughGUID = Guid.NewGuid().ToString() + Guid.NewGuid().ToString();
			this.CurrentStep = 1;
			this.CurrentInformationDirection = enumPunchthroughInformationDirection.clientToRouter;

			this.Network = _network;
			this.ClientInternalIP=_internalClientEndpoint.Address.MapToIPv4().ToString();
			this.ClientInternalPort = _internalClientEndpoint.Port;
			this.ClientExternalIP = _externalClientEndpoint.Address.MapToIPv4().ToString();
			this.ClientExternalPort = _externalClientEndpoint.Port;
		}

		public void SetStep2(string _clientID)
		{
			this.CurrentStep = 2;
			this.CurrentInformationDirection = enumPunchthroughInformationDirection.routerToHost;
			this.ClientID = _clientID;
		}

		/// <summary>
		/// The host endpoints go through the same IPv4 mapping as the client's endpoints in the
		/// constructor.
		/// </summary>
		public void SetStep3(string _hostID, IPEndPoint _internalHostEndpoint, IPEndPoint _externalHostEndpoint)
		{
			this.CurrentStep = 3;
			this.CurrentInformationDirection = enumPunchthroughInformationDirection.hostToRouter;
			this.HostID = _hostID;
			this.HostInternalIP = _internalHostEndpoint.Address.MapToIPv4().ToString();
			this.HostInternalPort = _internalHostEndpoint.Port;
			this.HostExternalIP = _externalHostEndpoint.Address.MapToIPv4().ToString();
			this.HostExternalPort = _externalHostEndpoint.Port;
		}

		public void SetStep4()
		{
			this.CurrentStep = 4;
			this.CurrentInformationDirection = enumPunchthroughInformationDirection.routerToClients;
		}



		/// <summary>
		/// Any serialization failure is swallowed and returns null, so callers must check for null
		/// before sending the result.
		/// </summary>
		public static string Serialize<T>(T input)
		{
			try
			{
				var serializer = new XmlSerializer(typeof(T));

				var stringWriter = new StringWriter();
				using (var writer = XmlWriter.Create(stringWriter))
				{
					serializer.Serialize(writer, input);
					return stringWriter.ToString();
				}
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Unlike Serialize, failures here throw: malformed XML, a type mismatch, or null input.
		/// Documents that contain a DTD are rejected, and no external resolver is used.
		/// </summary>
		public static T Deserialize<T>(string input) where T : class
		{
			var serializer = new XmlSerializer(typeof(T));

			using (StringReader sr = new StringReader(input))
			using (XmlReader reader = XmlReader.Create(sr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
			{
				return (T)serializer.Deserialize(reader);
			}
		}

	}
}
