/*
 * Day filters for aggregation: all days, weekdays, Saturday or Sunday.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum AggregationWeekdays
    {
        AllDays,
        Weekday,
        Saturday,
        Sunday
    }
}
