/*
 * Progress message whose text falls back to the value plus a percent sign when the text is null or
 * empty, so 40 becomes "40%".
 */
using SiMon_Common.Interfaces;

namespace IxvaNor.Library.Models.Messages;

public class BusyProgressMessage : IMessage
{
    public BusyProgressMessage(double value, string text = "")
    {
        Value = value;
        Text = string.IsNullOrEmpty(text) ? $"{value}%" : text;
    }

    public double Value { get; }
    public string Text { get; }
}
