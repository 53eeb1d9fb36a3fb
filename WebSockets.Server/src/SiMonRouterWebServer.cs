/*
 * Routes JSON text messages between WebSocket connections that are grouped by network name. A
 * router service joins the shared SimonRouterOpenConnections list when CanConnect admits it, and
 * it leaves the list on Dispose or when its idle timer fires. Each text frame is parsed into a
 * SiMonRouterWebsocketServiceMessageHandlerData and passed to HandleMessage. HandleMessage runs
 * the action keyed by the "m" field, and it runs the default forwarding as well when no action
 * matches or when the action returns true. Default forwarding sends a host's message to one client
 * by clientID or to every subscribed connection on the target network, and sends a viewer's
 * message to the first host there. SiMonAllowsNetwork decides whether a host receiver accepts the
 * sender's network.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;
using WebSockets.Common;
using WebSockets.Common.Events;
using System.Net.Sockets;
using System.Text;
using WebSockets.Events;
using System.Security.Cryptography;
using Newtonsoft.Json.Linq;
using System.Timers;


namespace WebSockets.Server
{


    public class SiMonRouterWebSocketService : WebSocketService
    {

        /// <summary>
        /// Set to true by the "setdecrypted" message. SendMessage and the tcppunch steps then pass
        /// true as Send's flag to this receiver, whatever the incoming frame was.
        /// </summary>
        public Boolean WantsDecryptedMessages { get; set; } = false;
        /// <summary>
        /// Attaches the text-frame router and the idle-timer handler so that every frame goes
        /// through SimonRouterWebSocketServiceOnTextFrame and an idle connection is removed and
        /// disposed. If attaching throws, the exception is logged and the object is still
        /// constructed.
        /// </summary>
        public SiMonRouterWebSocketService(ConnectionDetails connectionDetails, IWebSocketLogger logger)
        : base(connectionDetails, logger)
        {
            

            try
            {



                TextFrame += SimonRouterWebSocketServiceOnTextFrame;

                OnIdleTimer += OnSimonRouterIdleTimer;
                IdleTimerTimeout = 300000;
            }
            catch (Exception e)
            {
                _logger.Error(e);
            }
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
        /// Builds one line of the form "started: ..., network: ..., type: host|viewer, ip: ...,
        /// idle time: ...". Handle_GetNetworkInformation appends one such line per listed
        /// connection. Each value goes through ValueOrDefault with a fallback such as
        /// "&lt;unknown&gt;".
        /// </summary>
        public string GetInformationString()
        {
            var network = ValueOrDefault(Network, "<unspecified>");
            var timestamp = ValueOrDefault(ConnectTimeStamp, DateTime.MinValue);
            // IdleStopWatch may be null, so ?. yields a null TimeSpan?, which is handed to
            // ValueOrDefault with "<unknown>" as the fallback.
            var idletime = ValueOrDefault(IdleStopWatch?.Elapsed, "<unknown>");
            var remoteEndPoint = ValueOrDefault(TcpClient.Client.RemoteEndPoint, "<unknown>");
            var serviceType = IsHost ? "host" : "viewer";

            var sb = new StringBuilder();

            sb.Append("started: ").Append(timestamp).Append(", ");
            sb.Append("network: ").Append(network).Append(", ");
            sb.Append("type: ").Append(serviceType).Append(", ");
            sb.Append("ip: ").Append(remoteEndPoint).Append(", ");
            sb.Append("idle time: ").Append(idletime);

            return sb.ToString();
        }

        /// <summary>
        /// Shorter form returned by GetServiceInformation: network, host or viewer, and _UID,
        /// without the timestamp, address or idle time.
        /// </summary>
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





        /// <summary>
        /// Runs when the base class raises OnIdleTimer. Removal takes the list lock, as CanConnect
        /// and Dispose do. The handler then detaches itself so it fires at most once for this
        /// instance before Dispose.
        /// </summary>
        void OnSimonRouterIdleTimer(object sender, ElapsedEventArgs e)
        {

            lock (SimonRouterOpenConnections.OpenConnections)
            { 
                SimonRouterOpenConnections.OpenConnections.Remove(this);
            }

            OnIdleTimer -= OnSimonRouterIdleTimer;

            // Dispose removes this service from the list again; List.Remove just returns false
            // when the item is already gone.
            Dispose();
        }

        // A closed connection leaves the router's list, so its network can take a new host at once.
        public override void Dispose()
        {
            lock (SimonRouterOpenConnections.OpenConnections)
            {
                SimonRouterOpenConnections.OpenConnections.Remove(this);
            }
            base.Dispose();
        }
 
        /// <summary>
        /// Runs the connection through the base class's OpenBlocking on this service's stream and
        /// socket, passing CancellationToken.None, which can never be cancelled.
        /// </summary>
        public override void Respond()
        {   
            OpenBlocking(_Stream, _TcpClient.Client, false, CancellationToken.None);
        }
        /// <summary>
        /// Admits a connection unless it claims to be a host on a network that already has one. An
        /// admitted connection is added to the shared list, which is what makes it visible to
        /// routing, to DoesNetworkHaveHost and to network listings. Example: a second host on
        /// network "A" gets false and a warning, while any number of viewers on "A" get true.
        /// </summary>
        public override bool CanConnect()
        {
            lock (SimonRouterOpenConnections.OpenConnections)
            {
                var alreadyAHost = IsHost && DoesNetworkHaveHost(Network);
                if (alreadyAHost)
                {
                    _logger.Warning("Connection refused for network {0}", Network);
                    return false;
                }
            }

            lock (SimonRouterOpenConnections.OpenConnections)
            {
                SimonRouterOpenConnections.OpenConnections.Add(this);
            }

            return true;

        }

        /// <summary>
        /// Counts the hosts on the given network in the shared list; CanConnect calls it while
        /// holding the list lock. Networks are compared with string ==, so a null network matches
        /// only other null networks.
        /// </summary>
        private static Boolean DoesNetworkHaveHost(String network)
        {
            var hostCount = SimonRouterOpenConnections.OpenConnections.Where(item => item.Network == network && item.IsHost == true).Count();

            return hostCount != 0;
        }

        /// <summary>
        /// Performs the handshake through the base class's PerformHandshake with true. Any failure
        /// is logged instead of thrown.
        /// </summary>
        public override void Refuse()
        {
            try
            {
                PerformHandshake(_Stream, true);
            }
            catch (Exception e)
            {
                _logger.Error(e);
            }
        }

        /// <summary>
        /// Turns each text frame into handler data. TargetNetwork starts as this connection's
        /// network and is replaced by "tn" when present. ClientId and MessageType stay empty
        /// strings when "clientID" or "m" is absent. Example: on network "A", {"m":"x","tn":"B"}
        /// yields MsgType "x", TargetNetwork "B" and ClientId "".
        /// </summary>
        protected void SimonRouterWebSocketServiceOnTextFrame(object sender, TextFrameEventArgs args)
        {
            var originalMsg = args.Text;
            // Parsing sits before the try, so the catch below covers only the property reads.
            var orgJson = JObject.Parse(originalMsg);

            var TargetNetwork = this.Network;
            var ClientId = "";
            var MessageType = "";

            try
            {

                if (!(orgJson.Property("clientID") is null)) ClientId = orgJson.GetValue("clientID").ToString();
                if (!(orgJson.Property("m") is null)) MessageType = orgJson.GetValue("m").ToString();

                if (!(orgJson.Property("tn") is null)) TargetNetwork = orgJson.GetValue("tn").ToString();
                // The added "sn" lands only in the parsed object passed on as OrgObj; the default
                // forwarding sends the frame's original text.
                if (orgJson.Property("sn") is null) orgJson.Add("sn", this.Network);

            }
            catch (Exception E)
            {
                _logger.Error("Exception occured: {0}. Message is {1}",E.Message,originalMsg);
            }

            var input = new SiMonRouterWebsocketServiceMessageHandlerData(this, args, originalMsg, orgJson, TargetNetwork, ClientId, MessageType, this._logger);

            SiMonRouterWebsocketServiceMessageHandler.HandleMessage(input);
        }

        /// <summary>
        /// Returns true only when InputNetwork is non-empty, TargetService is non-null and its
        /// PartnerAllowedSourceNetworks holds InputNetwork or "*"; empty entries are skipped.
        /// Examples: the list {"", "B"} with "A" gives false, {"*"} with "A" gives true, and an
        /// empty list gives false for any input. The method reads only its arguments, not this
        /// instance.
        /// </summary>
        public bool SiMonAllowsNetwork(String InputNetwork, WebSocketService TargetService)
        {
            if (String.IsNullOrEmpty(InputNetwork)) { return false; }
            if (TargetService == null) { return false; }
            if (TargetService.PartnerAllowedSourceNetworks.Count <= 0) { return false; }
            foreach (var n in TargetService.PartnerAllowedSourceNetworks)
            {
                if (String.IsNullOrEmpty(n)) { continue; }
                if (n == InputNetwork) { return true; }
                if (n == "*") { return true; } //* (asterisk) allows a wildcard to any other value
                continue;
            }
            return false;
        }
    }

    /// <summary>
    /// Static dispatcher shared by every router service; it holds no per-connection state of its
    /// own and works on the services and the shared list.
    /// </summary>
    public static class SiMonRouterWebsocketServiceMessageHandler {

        /// <summary>
        /// Finds the first action whose key equals MsgType exactly, which is a case-sensitive
        /// match. The list holds nullable tuples, so Find returns null when nothing matches. Among
        /// the listed actions only "getnetworkinformation" returns true, so that request is also
        /// forwarded, while the others consume their message. An unknown or empty "m" goes straight
        /// to the default handler.
        /// </summary>
        public static void HandleMessage(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            var action = ListOfActions.Find(x => x?.Item1 == input.MsgType);
            // returns true, if the default action shall also be performed
            var handlemetoo = true;
            if (action != null) handlemetoo = action.Value.Item2(input);

            if (handlemetoo) DefaultHandlerFunction(input);
            return ;



        }

        /// <summary>
        /// Receivers are the connections on the target network, other than the sender, that have at
        /// least one subscription. In this code Handle_NetAuth is what adds the "*" subscription,
        /// so a connection that has sent no "netAuth" is not picked here unless it is subscribed
        /// some other way. Any exception during routing is logged, not rethrown.
        /// </summary>
        private static void DefaultHandlerFunction(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            try
            {

                var clientsOnNetwork = SimonRouterOpenConnections
                    .OpenConnections
                    .Where(item => item.Network == input.TargetNetwork && !ReferenceEquals(item, input.MyWebSocketService) && item.Subscriptions.Count > 0) // we dont want to send to ourselves
                    .ToList();


                // if we are the host we send to all connections in the same network but exclude the clientid or try to sent to the (single) target given
                if (input.MyWebSocketService.IsHost)
                {

                    // special treatment if the client has a clientid
                    if (!String.IsNullOrEmpty(input.ClientId))
                    {
                        HandleHostWithClientId(input, clientsOnNetwork);

                    }
                    else
                    {
                        HandleHostWithEmptyClientId(input, clientsOnNetwork);
                    }
                }
                else
                {
                    // client .. send to the first host we find for this network
                    HandleClient(input, clientsOnNetwork);

                }

            }
            catch (Exception E)
            {
                input.Logger.Error(E);
            }
        }

        /// <summary>
        /// Delivers to the first receiver whose ClientId equals the message's clientID, and sends
        /// nothing when none matches. If that receiver is itself a host, it must list the sender's
        /// own network, not the target network, or "*".
        /// </summary>
        private static void HandleHostWithClientId(SiMonRouterWebsocketServiceMessageHandlerData input, List<SiMonRouterWebSocketService> clientsOnNetwork)
        {
            var reciever = clientsOnNetwork.FirstOrDefault(item => item.ClientId == input.ClientId);
            if (reciever == null) return;

            // a host may only be reached if it allows the sender's network
            if (reciever.IsHost && !input.MyWebSocketService.SiMonAllowsNetwork(input.MyWebSocketService.Network, reciever))
                return;

            SendMessage(input, reciever);
        }

        /// <summary>
        /// Broadcasts to every receiver. Non-host receivers always get the message, and host
        /// receivers get it only if they allow the sender's network. Example: on target network "B"
        /// with viewers v1 and v2 and a host h that allows only "C", a host on "A" reaches v1 and
        /// v2 but not h.
        /// </summary>
        private static void HandleHostWithEmptyClientId(SiMonRouterWebsocketServiceMessageHandlerData input, List<SiMonRouterWebSocketService> clientsOnNetwork)
        {
        
            foreach (var reciever in clientsOnNetwork)
            {
                if (reciever == null) continue;

                // a host may only be reached if it allows the sender's network
                if (reciever.IsHost && !input.MyWebSocketService.SiMonAllowsNetwork(input.MyWebSocketService.Network, reciever))
                    continue;

                SendMessage(input, reciever);
            }
        }

        /// <summary>
        /// A non-host sender reaches only the first host found among the receivers. When the target
        /// network equals the sender's network, no allowance check runs; when it differs, the host
        /// must allow the sender's network. Example: a viewer on "A" sending with "tn":"B" reaches
        /// B's host only if that host lists "A" or "*".
        /// </summary>
        private static void HandleClient(SiMonRouterWebsocketServiceMessageHandlerData inputData, List<SiMonRouterWebSocketService> clientsOnNetwork)
        {
            var host = clientsOnNetwork.FirstOrDefault(item => item.IsHost);
            if (host == null) return;

            // a host on another network may only be reached if it allows the sender's network
            if (inputData.TargetNetwork != inputData.MyWebSocketService.Network && !inputData.MyWebSocketService.SiMonAllowsNetwork(inputData.MyWebSocketService.Network, host))
                return;

            SendMessage(inputData, host);

        }

        /// <summary>
        /// Always forwards the frame's original text, not OrgObj. A receiver with
        /// WantsDecryptedMessages gets Send's flag true. Otherwise the flag is the inverse of
        /// WasEncrypted, so an encrypted incoming frame is sent with false and a plain one with
        /// true.
        /// </summary>
        private static void SendMessage(SiMonRouterWebsocketServiceMessageHandlerData inputData, SiMonRouterWebSocketService service)
        {
            
            if ( service.WantsDecryptedMessages)
            {
                service.Send(inputData.MyTextEventArgs.Text, true); 
            }
            else
            {
                service.Send(inputData.MyTextEventArgs.Text, !inputData.MyTextEventArgs.WasEncrypted);
            }
            
        }

        /// <summary>
        /// Maps an "m" value to a handler; a handler that returns true asks HandleMessage to run
        /// the default forwarding as well. Find returns the first match, so a repeated key would
        /// leave later entries unreachable.
        /// </summary>
        static List<(string,Func< SiMonRouterWebsocketServiceMessageHandlerData, bool>)?> ListOfActions = new List<(string, Func<SiMonRouterWebsocketServiceMessageHandlerData, bool>)?>()
        {
             ("getnetworkinformation", Handle_GetNetworkInformation )
             , ("netAuth", Handle_NetAuth)
             , ("hostrouterpingreq", Handle_HostRouterPingReq)
             , ("setdecrypted", Handle_SetDecrypted)
             , ("hostpunchthroughinformation", Handle_HostPunchThroughInformation)
             , ("tcppunch", Handle_TCPPunch)

        };

        /// <summary>
        /// Reads an optional "d" that limits the listing to one network; without it, every
        /// connection is listed. Entries are ordered by network and then with hosts before viewers,
        /// because descending order on a bool puts true first. The reply is
        /// {"m":"RealTimeDK","d":"RouterInformation|..."}, with one GetInformationString line per
        /// connection after the bar, or nothing there when no connection matches.
        /// </summary>
        private static bool Handle_GetNetworkInformation(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            var singleNetwork = "";
            var inputjson = JObject.Parse(input.OrgMsg);
            if (!(inputjson.Property("d") is null)) singleNetwork = inputjson.GetValue("d").ToString();

            var outputjson = new JObject();
            outputjson.Add("m", "RealTimeDK");



            IOrderedEnumerable<WebSockets.Server.SiMonRouterWebSocketService> connectionsToList;

            if (String.IsNullOrEmpty(singleNetwork))
            {
             connectionsToList=  SimonRouterOpenConnections
              .OpenConnections
              .OrderBy(x => x.Network)
              .ThenByDescending(y => y.IsHost);
            }
            else
            {
             connectionsToList =   SimonRouterOpenConnections
                   .OpenConnections.Where(x => x.Network == singleNetwork)
                   .OrderBy(x => x.Network)
                   .ThenByDescending(y => y.IsHost);
            }

            var sb = new StringBuilder();

            foreach (var item in connectionsToList)
            {                
                sb.AppendLine(item.GetInformationString());
            }

            outputjson.Add("d", "RouterInformation|" + sb.ToString());

            input.MyWebSocketService.Send(outputjson.ToString(), !input.MyTextEventArgs.WasEncrypted);
            return true;
        }

        /// <summary>
        /// Moves this connection to TargetNetwork, which is the "tn" value, or its current network
        /// when "tn" is absent. It also subscribes the connection with "*" so it becomes a receiver
        /// for default forwarding. The reply echoes its ClientId, and returning false stops the
        /// message here.
        /// </summary>
        private static bool Handle_NetAuth(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            input.MyWebSocketService.Network = input.TargetNetwork;
            input.MyWebSocketService.Subscriptions.Add("*");



            var outputjson = new JObject();
            outputjson.Add("m", "netAuth");
            outputjson.Add("clientID",  input.MyWebSocketService.ClientId );

            input.MyWebSocketService.Send(outputjson.ToString(), !input.MyTextEventArgs.WasEncrypted);
            return false;
        }

        /// <summary>
        /// Answers with "routerhostpingansw". When the sender's network is not "xNet", the first
        /// host on "xNet" also gets {"m":"RealTimeDK","d":"&lt;network&gt;.Alive|1"}, for example
        /// "A.Alive|1", sent with Send's flag false however the ping arrived.
        /// </summary>
        private static bool Handle_HostRouterPingReq(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            var outputjson = new JObject();
            outputjson.Add("m", "routerhostpingansw");

            input.MyWebSocketService.Send(outputjson.ToString(), !input.MyTextEventArgs.WasEncrypted);


            if (input.MyWebSocketService.Network != "xNet")
            {
                var xNetHost = SimonRouterOpenConnections.OpenConnections.FirstOrDefault(x => x.Network == "xNet" && x.IsHost);
                if (xNetHost != null) {
                    var notif_outputjson = new JObject();
                    notif_outputjson.Add("m", "RealTimeDK");
                    notif_outputjson.Add("d", input.MyWebSocketService.Network + ".Alive|1");

                    xNetHost.Send(notif_outputjson.ToString(), false);
                }
            }

            return false;
        }

        /// <summary>
        /// Marks this connection for decrypted delivery and sends no reply; nothing in this code
        /// sets the flag back to false.
        /// </summary>
        private static bool Handle_SetDecrypted(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            input.MyWebSocketService.WantsDecryptedMessages = true;
            return false;
        }

        /// <summary>
        /// Replies with "v" set to "True" only when a host exists on the sender's network and that
        /// host has PartnerPunchthroughEnabled; otherwise "v" is "False". The search does not
        /// exclude the sender, so a host asking about its own network gets its own setting.
        /// </summary>
        private static bool Handle_HostPunchThroughInformation(SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            var host = SimonRouterOpenConnections.OpenConnections.FirstOrDefault(x => x.Network == input.MyWebSocketService.Network && x.IsHost);
            var outputjson = new JObject();
            outputjson.Add("m", "hostpunchthroughinformation");
            outputjson.Add("v", "False");

            if (host != null)
            {
                if (host.PartnerPunchthroughEnabled)
                {
                    outputjson["v"] = "True";
                }
            }
            input.MyWebSocketService.Send(outputjson.ToString(), !input.MyTextEventArgs.WasEncrypted);
            return false;
        }

        /// <summary>
        /// Relays a punch-through exchange carried in "v" as a serialized clsPunchThroughHelper. At
        /// step 1 the router records the sender's address and port as seen on this socket, advances
        /// to step 2 with the sender's ClientId and forwards the result to the first subscribed
        /// host on the sender's network. At step 3 it records the sender's address as the host's,
        /// advances to step 4 and sends the result to the sender and to the matching client. Any
        /// other step, an empty "v" or a null deserialization result sends nothing.
        /// </summary>
        private static bool Handle_TCPPunch( SiMonRouterWebsocketServiceMessageHandlerData input)
        {
            var orgJson = JObject.Parse(input.OrgMsg);


            var client = input.MyWebSocketService.TcpClient;
            var myLog = input.Logger;

            var v = "";
            if (!(orgJson.Property("v") is null)) v = orgJson.GetValue("v").ToString();

            if (!String.IsNullOrWhiteSpace(v))
            {
                var tp = WebSockets.Common.Punchthrough.clsPunchThroughHelper.Deserialize<WebSockets.Common.Punchthrough.clsPunchThroughHelper>(v);
                if (tp != null)
                {
                    myLog.Information(tp.GetFormatedInfo());
                    myLog.Information($"Additional client info rmt: {client.Client.RemoteEndPoint} lcl:{client.Client.LocalEndPoint}");

                    switch (tp.CurrentStep)
                    {
                        case 1:
                            tp.SetStep2(input.MyWebSocketService.ClientId);
                            // The cast holds because the RemoteEndPoint of a TCP socket is an
                            // IPEndPoint.
                            tp.ClientExternalIP = ((IPEndPoint)client.Client.RemoteEndPoint).Address.ToString();
                            tp.ClientExternalPort = ((IPEndPoint)client.Client.RemoteEndPoint).Port;

                            orgJson["v"] = WebSockets.Common.Punchthrough.clsPunchThroughHelper.Serialize<WebSockets.Common.Punchthrough.clsPunchThroughHelper>(tp);

                            var clientsOnNetwork = SimonRouterOpenConnections
                                .OpenConnections
                                .Where(item => item.Network == input.MyWebSocketService.Network && !ReferenceEquals(item, input.MyWebSocketService) && item.Subscriptions.Count > 0) // we dont want to send to ourselves
                                .ToList();

                            var recv = clientsOnNetwork.FirstOrDefault(item => item.IsHost);

                            if (recv != null)
                            {

                                if (recv.WantsDecryptedMessages)
                                {
                                    recv.Send(orgJson.ToString(), true);
                                }
                                else
                                {
                                    recv.Send(orgJson.ToString(), !input.MyTextEventArgs.WasEncrypted);
                                }

                            }
                            break;

                        case 3:
                            var clientsOnNetworkAtStep3 = SimonRouterOpenConnections
                             .OpenConnections
                             .Where(item => item.Network == input.MyWebSocketService.Network && !ReferenceEquals(item, input.MyWebSocketService) && item.Subscriptions.Count > 0) // we dont want to send to ourselves
                             .ToList();

                            // The receiver must be another subscribed connection on the sender's
                            // network whose ClientId equals tp.ClientID; when there is none, the
                            // step-3 message is dropped.
                            var recv2 = clientsOnNetworkAtStep3.FirstOrDefault(x => x.ClientId == tp.ClientID);

                            if (recv2 != null)
                            {
                                tp.SetStep4();
                                tp.HostExternalIP = ((IPEndPoint)client.Client.RemoteEndPoint).Address.ToString();
                                tp.HostExternalPort = ((IPEndPoint)client.Client.RemoteEndPoint).Port;

                                orgJson["v"] = WebSockets.Common.Punchthrough.clsPunchThroughHelper.Serialize<WebSockets.Common.Punchthrough.clsPunchThroughHelper>(tp);


                                // Step 4 goes to both ends. The sender and recv2 each get Send's
                                // flag from their own WantsDecryptedMessages, falling back to the
                                // inverse of the incoming frame's WasEncrypted.
                                if (input.MyWebSocketService.WantsDecryptedMessages)
                                {
                                    input.MyWebSocketService.Send(orgJson.ToString(), true);
                                }
                                else
                                {
                                    input.MyWebSocketService.Send(orgJson.ToString(), !input.MyTextEventArgs.WasEncrypted);
                                }

                                if (recv2.WantsDecryptedMessages)
                                {
                                    recv2.Send(orgJson.ToString(), true);
                                }
                                else
                                {
                                    recv2.Send(orgJson.ToString(), !input.MyTextEventArgs.WasEncrypted);
                                }
                            }
                            break;
                    }


                }
            }

            return false;

        }

    }

    /// <summary>
    /// Carries one incoming frame through dispatch: the sending service, the raw event args and
    /// text, the parsed object with "sn" added when missing, and the TargetNetwork, ClientId and
    /// MsgType taken from it. Logger can only be set in the constructor.
    /// </summary>
    public class SiMonRouterWebsocketServiceMessageHandlerData { 
        public SiMonRouterWebSocketService MyWebSocketService { get; set; }

        public TextFrameEventArgs MyTextEventArgs { get; set; }

        public String OrgMsg { get; set; }

        public JObject OrgObj { get; set; }

        public String TargetNetwork { get; set; }
        public String ClientId { get; set; }
        public String MsgType { get; set; }

        public IWebSocketLogger Logger { get; }

        public SiMonRouterWebsocketServiceMessageHandlerData(
            SiMonRouterWebSocketService myWebSocketService, 
            TextFrameEventArgs myTextEventArgs, 
            String orgMsg, JObject orgObj, 
            String targetNetwork, 
            String clientId, 
            String msgType,
            IWebSocketLogger logger) {
            this.MyWebSocketService = myWebSocketService;
            this.MyTextEventArgs = myTextEventArgs;
            this.OrgMsg = orgMsg;
            this.OrgObj = orgObj;
            this.TargetNetwork = targetNetwork;
            this.ClientId = clientId;
            this.MsgType = msgType;
            this.Logger = logger;
        }

    }
}
