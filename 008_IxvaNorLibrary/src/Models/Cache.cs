using CommunityToolkit.Mvvm.ComponentModel;
using GalreRio;
using SiMon_Classes;
using IxvaNor.Library;
using System.Data.Common;

namespace IxvaNor.Library.Models
{
    public partial class Cache : clsCacheBase
    {
        /// <summary>
        /// The three websocket parts are observable so bound views update when a connection is
        /// attached or replaced.
        /// </summary>
        [ObservableProperty]
        private IWebsocket? _Websocket;
        [ObservableProperty]
        private IWebsocketHandler? _WebsocketHandler;
        [ObservableProperty]
        private IWebsocketSender? _WebsocketSender;
    }
}
