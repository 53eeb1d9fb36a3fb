/*
 * Serves WebSocket connections on the "/simon" path, as chosen by ServiceFactory. Each text frame
 * is parsed as JSON and raised through onMyReceived as a list holding the ClientId, the parsed
 * object and this service. A frame that is not valid JSON is logged and dropped. The information
 * strings follow the router service's format but leave out the idle time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;
using System.Text;
using Newtonsoft.Json.Linq;
using WebSockets.Common;
using WebSockets.Common.Events;
using WebSockets.Events;
using WebSockets.Server.Http;

namespace WebSockets.Server
{
    public class SimonWebSocketService : WebSocketService
    {

        public SimonWebSocketService(Stream stream, TcpClient tcpClient, String header, IWebSocketLogger logger)
        : base(stream, tcpClient, header, true, logger)
        { TextFrame += ParseAndRaiseEvent;  }


        /// <summary>
        /// The list order is fixed here: index 0 is ClientId, index 1 is the JObject and index 2 is
        /// this service.
        /// </summary>
        private void ParseAndRaiseEvent(object sender, TextFrameEventArgs e)
        {
            try
            {
                var json = JObject.Parse(e.Text);
                onMyReceived(new TextEventArgs(new List<Object>{
                        ClientId,json,this
                    })  );
            }
            catch (Exception E) { _logger.Error(E); }
        }

        private string ParseAndRespondMessage(String inMsg)
        {
            var outMsg = System.IO.File.ReadAllText("Sheme.html");

            var json = JObject.Parse(inMsg);
            JToken callback_id = json.GetValue("callback_id");
            json = new JObject(
                                new JProperty("callback_id", callback_id),
                                new JProperty("data", outMsg)
                                );
            outMsg = json.ToString();
            return outMsg;
        }


        public override string GetFullServiceInformation()
        {
            return GetInformationString();
        }

        public override string GetServiceInformation()
        {
            return GetSimpleInformationString();
        }

        /// <summary>
        /// Same layout as the router service's line without the idle time: start time, network,
        /// host or viewer, and remote address, each passed through ValueOrDefault.
        /// </summary>
        public string GetInformationString()
        {
            var network = ValueOrDefault(Network, "<unspecified>");
            var timestamp = ValueOrDefault(ConnectTimeStamp, DateTime.MinValue);
            var remoteEndPoint = ValueOrDefault(TcpClient.Client.RemoteEndPoint, "<unknown>");
            var serviceType = IsHost ? "host" : "viewer";

            var sb = new StringBuilder();

            sb.Append("started: ").Append(timestamp).Append(", ");
            sb.Append("network: ").Append(network).Append(", ");
            sb.Append("type: ").Append(serviceType).Append(", ");
            sb.Append("ip: ").Append(remoteEndPoint);

            return sb.ToString();
        }

        public string GetSimpleInformationString()
        {
           var network = ValueOrDefault(Network, "<unspecified>"); 
            var serviceType = IsHost ? "host" : "viewer";

            var sb = new StringBuilder();

            sb.Append("network: ").Append(network).Append(", ");
            sb.Append("type: ").Append(serviceType).Append(", ");
            sb.Append("id: ").Append(_UID);
            return sb.ToString();
        }

    
    }
}
