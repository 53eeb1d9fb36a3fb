/*
 * Relative date anchors, ranging from the current moment up to the current year.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum RelativeDates
    {
        Now,
        ThisHour,
        Today,
        ThisWeek,
        ThisMonth,
        ThisYear
    }
}
