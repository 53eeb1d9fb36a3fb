using CommunityToolkit.Mvvm.Messaging.Messages;
using System.Collections.Generic;

using SiMon_Common.Enums;
using SiMon_Common.Interfaces;
using SiMon_Classes;

namespace SiMon_Common.Messages;

public class OpenDataKonfigDiagramMessage(clsCacheBase cache, List<clsDataKonfig> dks) 
    : RequestMessage<DialogResultType>, IMessage
{
    /// <summary>
    /// The sender gets a DialogResultType reply from the receiver through the request message.
    /// </summary>
    public clsCacheBase Cache { get; } = cache;
    //Note, this is the list of all checked datakonfigs, to be displayed in the diagram
    public List<clsDataKonfig> DataKonfigs { get; } = dks;
}
