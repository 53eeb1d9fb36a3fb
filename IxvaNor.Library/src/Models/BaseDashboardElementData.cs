/*
 * Plain property bag for one dashboard element: its text, data configurations, a string-to-string
 * mapping, its size, its vertical and horizontal position, and its element kind. Text and both
 * collections start empty rather than null, so callers can read or append to them without null
 * checks.
 */
using SiMon_Classes;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models.Enums;

namespace IxvaNor.Library.Models
{
    public class BaseDashboardElementData : IDashboardElementData
    {
        #region Constructor
        public BaseDashboardElementData() { }
        #endregion

        #region Properties
        public string Text { get; set; } = "";
        public List<clsDataKonfig> DataKonfigs { get; set; } = new List<clsDataKonfig>();
        public Dictionary<string, string> SNameToDescriptionMapper { get; set; } = new Dictionary<string, string>();
        public int ElementWidth { get; set; }
        public int ElementHeight { get; set; }
        public int VerticalPosition { get; set; }
        public int HorizontalPosition { get; set; }
        public DashboardElement Type { get; set; }
        #endregion
    }
}
