/*
 * Message requesting the DK panel, flagged when it comes from the analysis control; the flag
 * defaults to false.
 */
using SiMon_Common.Interfaces;

namespace IxvaNor.Library.Models.Messages;

public class OpenDkPanelMessage : IMessage
{
    public OpenDkPanelMessage(bool fromAnalysationControl = false) => FromAnalysationControl = fromAnalysationControl;

    public bool FromAnalysationControl { get; }
}
