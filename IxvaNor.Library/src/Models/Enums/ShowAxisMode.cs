/*
 * Axis display modes: all axes, only X and Y, or none.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum ShowAxisMode
    {
        All,
        XAndY,
        None
    }
}
