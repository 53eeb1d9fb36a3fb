/*
 * Source kinds for a value: DataKonfig, Formula or Static.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum SourceType
    {
        DataKonfig,
        Formula,
        Static
    }
}
