/*
 * Websocket sender that passes the cache, socket and messenger to its base and names the
 * compressed init-config request as its init message.
 */
using SiMon_Classes;
using GalreRio;
using CommunityToolkit.Mvvm.Messaging;

namespace IxvaNor.Library.Web;

internal class WebsocketSender: clsWebsocketSenderBase
{
	public WebsocketSender(clsCacheBase cache, IWebsocket socket, IMessenger messenger) : base(cache, socket,messenger)
	{

	}

	protected override clsCacheBase.WebsocketMessageType GetInitRequest()
	{
		return clsCacheBase.WebsocketMessageType.configrequestinitconfigcomp;
	}


}
