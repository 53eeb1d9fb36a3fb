using SiMon_Common.Enums;

namespace SiMon_Common.Messages;

//Message is used to change between the Full export and DataKonfig export menus
// (through registering to the individual viewmodels)
public class ExportDatakonfigMenuChangeMessage(ExportDatakonfigMenuType changeTo)
{
    /// <summary>
    /// Names the menu to switch to, not the one being left.
    /// </summary>
    public ExportDatakonfigMenuType ChangeToMenu { get; } = changeTo;
}
