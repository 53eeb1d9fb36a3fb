using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using IxvaNor.Library.Models;
using IxvaNor.Library.Web;
using SiMon_Common.Services;
using WebSockets.Common;
using WebSockets.Server;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace IxvaNorLibrary.Tests;

/// <summary>
/// A router (WebSockets.Server's WebServer) on a free loopback port with the host stand-in joined as the host of a fresh network. Its
/// data: "a" = 100..109 and "b" = 0,10..90 once a minute from 2024-05-01 10:00, "Meter" read every hour from 2024-05-01
/// to 05-04 00:00 (rising 1 an hour on the 1st, 2 on the 2nd, 3 on the 3rd); images 1 = {1,2,3} and 2 = {4,5}. One viewer ("anna") is logged in through SiMon_Common's
/// login service and joined as IxvaNor's MainViewModel.Login joins it: Cache, WebsocketHandler and its sender, init request.
/// </summary>
public sealed class LoopbackHost : IDisposable
{
    public static readonly DateTime Start = new(2024, 5, 1, 10, 0, 0);
    private readonly string _Network = Guid.NewGuid().ToString();
    private readonly string _DataFile = Path.GetTempFileName();
    private readonly WebServer _Server;
    private readonly SiMonHost.HostStandIn _Host;
    private readonly IWebsocket _Socket;
    public IMessenger Messenger { get; } = new WeakReferenceMessenger();
    public Cache Cache { get; } = new();
    public IWebsocketSender Sender { get; }

    public LoopbackHost()
    {
        string Series(string name, IEnumerable<(DateTime time, double value)> values) =>
            $"{{name:'{name}',type:'Numeric',values:[{string.Join(",", values.Select(v => $"{{time:'{v.time:s}',value:{v.value}}}"))}]}}";
        var minutes = Enumerable.Range(0, 10).Select(i => Start.AddMinutes(i)).ToList();
        var hours = Enumerable.Range(0, 73).Select(h => (new DateTime(2024, 5, 1).AddHours(h), (double)Enumerable.Range(0, h).Sum(k => k / 24 + 1)));
        File.WriteAllText(_DataFile, $"{{users:[{{name:'anna',password:'pw',type:'Admin'}}],datapoints:[" +
            $"{Series("a", minutes.Select((t, i) => (t, 100.0 + i)))},{Series("b", minutes.Select((t, i) => (t, 10.0 * i)))},{Series("Meter", hours)}]," +
            "images:[{id:1,name:'one.png',base64:'AQID'},{id:2,name:'two.png',base64:'BAU='}]}");
        var logger = new WebSocketLogger();
        _Server = new WebServer(new ServiceFactory(null, logger), logger);
        int port = _Server.Listen();
        _Host = new SiMonHost.HostStandIn(_DataFile);
        Assert.True(_Host.ConnectAsync("127.0.0.1", port, _Network).Result);

        var login = new DefaultHostLoginService("127.0.0.1", port, 0).GetLogin(false).TryLoginAsync(_Network, true, "anna", "pw").Result;
        Assert.True(login.WasSuccessful, $"{login.UnsuccessfulReason} {login.UnsuccessfulDetailReason}");
        _Socket = login.ResultingSocket;
        var handler = new WebsocketHandler(Cache, _Socket, Messenger);
        Sender = handler.Sender;
        Cache.WebsocketSender = Sender;
        Cache.WebsocketHandler = handler;
        Cache.Websocket = _Socket;
    }

    public void Dispose()
    {
        _Socket.ManuallyClose();
        _Host.Close();
        _Server.Dispose();
        File.Delete(_DataFile);
    }
}
