using System.Diagnostics.CodeAnalysis;
using CommunityToolkit.Mvvm.Messaging.Messages;

using SiMon_Classes;
using SiMon_Common.Enums;
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//This message is also a request message, so the receiver will open the edit window
// and will inform the sender of the message about the dialog result.
public class OpenDataKonfigEditWindowMessage(clsCacheBase cache, DataKonfigEditMode mode, clsDataKonfig dataKonfig)
    : RequestMessage<DialogResultType>, IMessage
{
    /// <summary>
    /// The reply is a DialogResultType. A receiver must reply exactly once, because the toolkit
    /// rejects a second reply.
    /// </summary>
    public clsCacheBase Cache { get; } = cache;
    public clsDataKonfig DataKonfig { get; } = dataKonfig;
    public DataKonfigEditMode Mode { get; } = mode;
}
