using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Enums;
using SiMon_Common.Interfaces;
using System.Collections.Generic;
using SiMon_Classes;

namespace SiMon_Common.Messages;

//This message is a request message, which instructs the window, to open the export window.
// And if it will be closed, the message will inform the sender of the message.
public class OpenDataKonfigExportWindowMessage(clsCacheBase cache, List<clsDataKonfig> dks)
    : RequestMessage<DialogResultType>, IMessage
{
    public clsCacheBase Cache { get; } = cache;
    /// <summary>
    /// The list is held by reference, so any change to it is seen by both sender and receiver.
    /// </summary>
    public List<clsDataKonfig> DataKonfigs { get; } = dks;
}
