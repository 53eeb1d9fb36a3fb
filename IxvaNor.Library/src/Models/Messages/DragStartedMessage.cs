/*
 * Message signalling that a drag has started, carrying a text set at construction.
 */
using SiMon_Common.Interfaces;

namespace IxvaNor.Library.Models.Messages;

public class DragStartedMessage : IMessage
{
    public DragStartedMessage(string text) => Text = text;

    public string Text { get; }
}
