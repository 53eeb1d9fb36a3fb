using SiMon_Classes;
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

// Message used to indicate that the metadata of a certain item has changed.
// Typically used by views / viewmodels.
public class MetaDataChangedMessage : IMessage
{
    public MetaDataChangedMessage(IDevOpsChangeable item, clsMacroTemplateMetaData metaData, bool trySaving = false)
    {
        Item = item;
        MetaData = metaData;
        // TrySaving defaults to false, so senders must opt in to ask for a save attempt.
        TrySaving = trySaving;
    }

    public IDevOpsChangeable Item { get; }
    public clsMacroTemplateMetaData MetaData { get; }
    public bool TrySaving { get; }
}
