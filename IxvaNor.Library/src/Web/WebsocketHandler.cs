/*
 * Routes incoming websocket messages by their type key to handler methods, which turn the payloads
 * into cache updates, callback results or application messages. The base class gets the
 * key-to-method map from GetRequestHandler and its sender from InitWebsocketSender. The messenger
 * passed to the constructor is shared with the sender and announces received DKs and cache
 * initialisation. When the init request completes, the config payload fills the cache first, then
 * ApplicationCacheHasBeenInitialisedMessage is sent.
 */
using System.Collections.Concurrent;
using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.Messaging;
using Newtonsoft.Json.Linq;
using SiMon_Classes;
using GalreRio;
using SiMon_Common.Messages;

namespace IxvaNor.Library.Web;

public class WebsocketHandler : clsWebsocketHandlerBase
{
	private IMessenger _ApplicationMessenger;

    public WebsocketHandler(clsCacheBase cache, IWebsocket socket, IMessenger messenger, ILogger logger = null, bool debug = false) : base(cache, socket, messenger, logger, debug)
    {
        _ApplicationMessenger = messenger;
    }

    protected override Dictionary<string, WebsocketRequestHandler> GetRequestHandler()
    {
        // Dictionary.Add throws on a duplicate key, so each message type can be registered only
        // once.
        Dictionary<string, WebsocketRequestHandler> Handler = new();
        // Requests
        Handler.Add("requestdkscomp", RequestDKsComp);
        Handler.Add("requestdiagrammcomp", HandleRequestDiagrammComp);
        Handler.Add("requestimagebinaries", HandleRequestImageBinaries);
        // Realtime
        Handler.Add("realtimedk", RealTimeDK);
        Handler.Add("realtimedkbase64", RealTimeDKBase64);

        return Handler;
    }

    protected override IWebsocketSender InitWebsocketSender(clsCacheBase cache)
    {
        // If the field is still null here, a new WeakReferenceMessenger is used, so the sender
        // always gets a messenger.
        _ApplicationMessenger ??= new WeakReferenceMessenger();

        var wsSender = new WebsocketSender(cache, _Socket, _ApplicationMessenger ?? throw new ArgumentException("Messenger was null"));
        Sender = wsSender;
        return wsSender;
    }

    protected override void OnInitRequestDone(object sender, clsWebsocketRequestArgs e)
    {
        RequestInitConfigCompressed(e);
    }

    internal void RequestDKsComp(clsWebsocketRequestArgs args)
    {
        var requestDk = HandleRequestDKsCompRequestReturnCreatedDKs(args);
        // When nothing was created, no message is sent.
        if (requestDk.Count == 0) return;
        // For example, DKs with IDs 3 and 7 named A and B give "(3) A,(7) B".
        var createdDks = string.Join(",", requestDk.Select(x => $"({x.ID}) {x.sName}"));
        var information = new BackgroundInformationMessage($"{requestDk.Count} dks received by host push: {createdDks}");
        _ApplicationMessenger?.Send(information);
    }

    private static void HandleRequestDiagrammComp(clsWebsocketRequestArgs args)
    {
        var dataItem = args.DataItem;
        var cache = args.Cache;

        var callBackId = args.CallBackID.ToString();

        var valueDates = TryReadDataDecompressAndDeserialize<ObservableCollection<clsValueDate>>(dataItem, "value");
        var queue = new ConcurrentQueue<clsValueDate>(valueDates);

        // The queue is handed back only if a non-null callback is registered under the request's
        // callback ID; otherwise the values are dropped.
        if (cache.CachedCallBacks.TryGetValue(callBackId, out var callBackHandler) && callBackHandler != null)
            callBackHandler.ReturnValue = queue;
    }

    private static void HandleRequestImageBinaries(clsWebsocketRequestArgs args)
    {
        // The images with their binaries go to the waiting callback, as the diagram values do.
        var images = TryReadDataDecompressAndDeserialize<List<clsBilder>>(args.DataItem, "value");
        // With no matching callback, the images are discarded.
        if (args.Cache.CachedCallBacks.TryGetValue(args.CallBackID.ToString(), out var callBackHandler) && callBackHandler != null)
            callBackHandler.ReturnValue = images;
    }

    internal void RequestInitConfigCompressed(clsWebsocketRequestArgs args)
    {
        var cache = args.Cache;
        var dataItem = args.DataItem;

        // The cache is filled before the message goes out, so subscribers receive an already
        // populated cache.
        clsCacheBase.FillCacheFromWebsocket(cache, dataItem);
        _ApplicationMessenger.Send(new ApplicationCacheHasBeenInitialisedMessage(cache));
    }

}
