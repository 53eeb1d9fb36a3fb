// Stand-in for the monitoring host server (it answers the viewers of one network through the router); not part of this project.
// Usage: SiMonHost <routerHost> <routerPort> <network> <data file>; joins the router as that network's host until stopped.
// The data file (JSON) holds users (name, password, type User|Konfig|Admin|SysAdmin, startupSchema, xamlTag), data points
// (name, type Integer|Bool|Numeric|String|DateTime, unit, description, values [{time, value}] in time order) and images
// (id, name, description, base64). Every answer is computed from that data and from what the viewers send.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using CryptoLib;
using GalreRio;
using Newtonsoft.Json.Linq;
using SiMon_Classes;
using static SiMon_Classes.clsCacheBase;

if (args.Length < 4)
{
    Console.Error.WriteLine("Usage: SiMonHost <routerHost> <routerPort> <network> <data file>");
    return 2;
}
var host = new SiMonHost.HostStandIn(args[3]);
if (!await host.ConnectAsync(args[0], int.Parse(args[1]), args[2]))
{
    Console.Error.WriteLine($"Could not join router {args[0]}:{args[1]} as host of network {args[2]}");
    return 1;
}
Console.WriteLine($"Host of network {args[2]} joined router {args[0]}:{args[1]}, data from {args[3]}");
Thread.Sleep(Timeout.Infinite);
return 0;

namespace SiMonHost
{
    /// <summary>
    /// Joins the router with GalreRio's host side (clsRouterLogin) and answers the viewer requests from its data file.
    /// </summary>
    public class HostStandIn
    {
        /// <summary>The host's start trigger: 1 after every (re)load of the data; the viewer's reload request waits for it.</summary>
        public const string StartUpDK = "@OnStartUp";

        private readonly string _DataFile;
        private readonly object _Lock = new();
        private readonly HashSet<string> _LoggedIn = new();
        private readonly Dictionary<string, Action<JObject>> _Handlers;
        private List<clsUser> _Users;
        private Dictionary<string, clsDataKonfig> _DKs;
        private Dictionary<string, List<clsValueDate>> _Values;
        private List<clsBilder> _Images;
        private Dictionary<long, byte[]> _Binaries;
        private readonly Dictionary<string, long> _IDs = new();
        private IWebsocket _Socket;

        public HostStandIn(string dataFile)
        {
            _DataFile = dataFile;
            _Handlers = new(StringComparer.OrdinalIgnoreCase)
            {
                [WebsocketMessageType.configrequestinitconfigcomp.GetEnumDescription()] = j => Reply(j, "", new JObject { ["datenpunkte"] = Compress(_DKs.Values), ["benutzer"] = Compress(_Users), ["bilder"] = Compress(_Images) }),
                [WebsocketMessageType.viewerrequestdkscomp.GetEnumDescription()] = j => Reply(j, Compress(_DKs.Values)),
                [WebsocketMessageType.viewerrequestdiagrammcomp.GetEnumDescription()] = j => Reply(j, Compress(DiagramValues((string)j["value"]))),
                [WebsocketMessageType.viewerrequestimagebinaries.GetEnumDescription()] = j => Reply(j, Compress(ImageBinaries((string)j["value"]))),
                [WebsocketMessageType.viewerpostdk.GetEnumDescription()] = j => PostDK((string)j["d"]),
                [WebsocketMessageType.configsave_createdkscomp.GetEnumDescription()] = j => CreateDKs((string)j["v"]),
                [WebsocketMessageType.configreloadhost.GetEnumDescription()] = j => { Load(); Send("", "realtimedk", $"{StartUpDK}|1", nameForValue: "d"); },
            };
            Load();
        }

        public async Task<bool> ConnectAsync(string routerHost, int routerPort, string network)
        {
            var result = await new clsRouterLogin(routerHost, routerPort, "router", network).TryConnect();
            if (!result.WasSuccessful) return false;
            _Socket = result.ResultingSocket;
            _Socket.JObjectReceived += (sender, j) =>
            {
                try { lock (_Lock) Handle(j); }
                catch (Exception ex) { Console.Error.WriteLine(ex); }
            };
            return true;
        }

        public void Close() => _Socket?.ManuallyClose();

        private void Load()
        {
            var data = JObject.Parse(File.ReadAllText(_DataFile));
            _Users = data["users"].Select(u =>
            {
                var user = new clsUser { Benutzername = (string)u["name"], rightConfigView = Enum.Parse<clsUser.UserTyp>("_" + (string)u["type"]),
                                         startupSchema = (string)u["startupSchema"] ?? "", UserXamlTag = (string)u["xamlTag"] ?? "" };
                user.SetPassword((string)u["password"]);
                return user;
            }).ToList();
            _DKs = new();
            _Values = new();
            foreach (var p in data["datapoints"])
            {
                var dk = Add(new clsDataKonfig { sName = (string)p["name"], valuetyp = Enum.Parse<clsDataKonfig.DataKonfigTyp>("_" + (string)p["type"]),
                                                 Einheit = (string)p["unit"] ?? "", bez = (string)p["description"] ?? "" });
                foreach (var v in p["values"] ?? new JArray())
                    Record(dk, v["value"].Type switch
                    {
                        JTokenType.Float or JTokenType.Integer => ((double)v["value"]).ToWebsocketString(),
                        JTokenType.Date => ((DateTime)v["value"]).ToWebsocketString(),
                        _ => (string)v["value"]
                    }, (DateTime)v["time"]);
            }
            Record(Add(new clsDataKonfig { sName = StartUpDK, valuetyp = clsDataKonfig.DataKonfigTyp._Integer }), "1", DateTime.Now);
            var images = data["images"] ?? new JArray();
            _Images = images.Select(i => new clsBilder { ID = (long)i["id"], Orgname = (string)i["name"], Bez = (string)i["description"] ?? "" }).ToList();
            _Binaries = images.ToDictionary(i => (long)i["id"], i => Convert.FromBase64String((string)i["base64"]));
        }

        private clsDataKonfig Add(clsDataKonfig dk)
        {
            // A name keeps its ID across reloads, so no data point takes an ID the viewers know for another.
            dk.ID = _IDs.TryGetValue(dk.sName, out var id) ? id : _IDs[dk.sName] = _IDs.Count + 1;
            _DKs[dk.sName] = dk;
            _Values[dk.sName] = new();
            return dk;
        }

        /// <summary>Sets the data point's value (websocket format) and keeps it in its history.</summary>
        private void Record(clsDataKonfig dk, string value, DateTime time)
        {
            dk.LastValue = value;
            dk.Datum = time;
            var wire = dk.SerialisationLastValue;
            var number = wire.FromWebsocketToDouble();
            _Values[dk.sName].Add(new clsValueDate { refID = dk.ID, DataType = dk.valuetyp, Datum = time, WertAsString = wire, WertText = wire, WertNumeric = number,
                                                     WertInt = (long)number, WertBool = (int)number, WertDateTime = wire.FromWebsocketToDateTime() ?? default });
        }

        private void Handle(JObject j)
        {
            var method = (string)j["m"];
            var client = (string)j["clientID"] ?? "";
            if (method == "viewerpingreq")
            {
                Send(client, "hostpingansw");
            }
            else if (method == "userlogin")
            {
                Send(client, method, Login(client, (string)j["username"], (string)j["passwort"]), (string)j["c_id"], "d");
            }
            else if (_LoggedIn.Contains(client) && method != null && _Handlers.TryGetValue(method, out var handler))
            {
                handler(j);
            }
        }

        /// <summary>Checks the password against the user's salted hash, as clsUser.SetPassword made it: "name|startup schema|xaml tag" or "false".</summary>
        private string Login(string client, string name, string password)
        {
            var user = _Users.FirstOrDefault(u => u.Benutzername == name);
            if (user == null || password == null || !CryptographicOperations.FixedTimeEquals(
                    SiMonUserCrypt.GenerateHash(Encoding.UTF8.GetBytes(password), user.HashSalt, user.HashIterations, user.PasswortHash.Length), user.PasswortHash))
            {
                _LoggedIn.Remove(client);
                return "false";
            }
            _LoggedIn.Add(client);
            return $"{user.Benutzername}|{user.startupSchema}|{user.UserXamlTag}";
        }

        /// <summary>"name|from|to" (websocket dates): the data point's values inside that window.</summary>
        private IEnumerable<clsValueDate> DiagramValues(string request)
        {
            var parts = (request ?? "").Split('|');
            var from = parts.ElementAtOrDefault(1).FromWebsocketToDateTime();
            var to = parts.ElementAtOrDefault(2).FromWebsocketToDateTime();
            if (from == null || to == null || !_Values.TryGetValue(parts[0], out var values)) return [];
            return values.Where(v => v.Datum >= from && v.Datum <= to).OrderBy(v => v.Datum);
        }

        /// <summary>"id|id|..": those of the images that the host has, with their binaries.</summary>
        private IEnumerable<clsBilder> ImageBinaries(string request)
        {
            var ids = (request ?? "").Split('|');
            return _Images.Where(i => ids.Contains(i.ID.ToString()))
                          .Select(i => new clsBilder { ID = i.ID, Orgname = i.Orgname, Bez = i.Bez, Binary = _Binaries[i.ID] });
        }

        /// <summary>"name|value[|timestamp]": sets a known data point and tells every viewer.</summary>
        private void PostDK(string data)
        {
            var parts = (data ?? "").Split('|');
            if (parts.Length < 2 || !_DKs.TryGetValue(parts[0], out var dk)) return;
            Record(dk, parts[1], parts.ElementAtOrDefault(2).FromWebsocketToDateTime() ?? DateTime.Now);
            Send("", "realtimedk", $"{dk.sName}|{dk.SerialisationLastValue}|{dk.Datum.ToWebsocketString()}", nameForValue: "d");
        }

        /// <summary>Adds the sent data points it doesn't have yet and pushes the added ones to every viewer.</summary>
        private void CreateDKs(string data)
        {
            var created = new List<clsDataKonfig>();
            foreach (var dk in modWebsocket.DecompressAndDeserialize<List<clsDataKonfig>>(data) ?? [])
            {
                if (_DKs.ContainsKey(dk.sName)) continue;
                Record(Add(dk), dk.SerialisationLastValue, DateTime.Now);
                created.Add(dk);
            }
            if (created.Count > 0) Send("", WebsocketMessageType.viewerrequestdkscomp.GetEnumDescription(), Compress(created));
        }

        private static string Compress<T>(IEnumerable<T> items) => modWebsocket.SerialiseAndCompress(new ObservableCollection<T>(items));

        /// <summary>Answers the request's method to the viewer that sent it, with its callback id (and data at the top level).</summary>
        private void Reply(JObject request, string value, JObject data = null)
        {
            var answer = SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket((string)request["clientID"], (string)request["m"], value, (string)request["c_id"]);
            answer.Merge(data);
            _Socket.SendWebSocket(answer);
        }

        /// <summary>An empty client id goes to every viewer of the network.</summary>
        private void Send(string client, string method, string value = "", string callbackId = "", string nameForValue = "value")
        {
            _Socket.SendWebSocket(SiMonWebSocketJObjectHelpers.GenerateJObjectForSiMonWebsocket(client, method, value, callbackId, nameForValue));
        }
    }
}
