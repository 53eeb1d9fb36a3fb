namespace IxvaNor.Library.Models.Enums
{
    /// <summary>
    /// How close two timestamps must be to count as the same point in time. Absolute requires an
    /// exact match.
    /// </summary>
    public enum ValueMatchingType
    {
        Absolute, // absolut same timespan
        Second,
        Minute,  // 1 minute
        Minute5, // 5 minutes
        Minute10, // 10 minutes
        Minute15, // 15 minutes
        Hour,
        Day,
        Week,
        Month,
        Year
    }
}
