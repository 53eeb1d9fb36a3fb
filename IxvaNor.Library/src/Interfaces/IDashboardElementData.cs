/*
 * Holds the state of a dashboard element as plain data: position, size, text, element kind, a List
 * of clsDataKonfig entries and a string-to-string description map.
 */
using SiMon_Classes;
using IxvaNor.Library.Models.Enums;

namespace IxvaNor.Library.Interfaces
{
    public interface IDashboardElementData
    {
        #region Public Properties

        List<clsDataKonfig> DataKonfigs { get; set; }
        int ElementHeight { get; set; }
        int ElementWidth { get; set; }
        int HorizontalPosition { get; set; }
        Dictionary<string, string> SNameToDescriptionMapper { get; set; }
        string Text { get; set; }
        DashboardElement Type { get; set; }
        int VerticalPosition { get; set; }

        #endregion Public Properties
    }
}
