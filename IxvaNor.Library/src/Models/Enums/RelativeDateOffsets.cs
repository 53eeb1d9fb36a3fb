/*
 * Units from minutes to years for offsetting a relative date.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum RelativeDateOffsets
    {
        Minutes,
        Hours,
        Days,
        Weeks,
        Months,
        Years
    }
}
