/*
 * Copies the given selection and optional preselected items into lists the message owns; a null
 * argument gives an empty list, so both properties are never null.
 */
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

public class AddItemsToSelectionMessage : IMessage
{
    public List<string> Selection { get; }
    public List<string> PreselectedItems { get; }

    public AddItemsToSelectionMessage(List<string> selection, List<string> preselectedItems = null)
    {
        Selection = new List<string>();
        if (selection != null)
        {
            Selection.AddRange(selection);
        }

        PreselectedItems = new List<string>();
        if (preselectedItems != null)
        {
            PreselectedItems.AddRange(preselectedItems);
        }
    }
}
