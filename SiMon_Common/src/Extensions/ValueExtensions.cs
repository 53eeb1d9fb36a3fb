namespace SiMon_Common.Extensions;

public static class ValueExtensions
{
    private const double _ZeroTolerance = 1e-10;

    /// <summary>
    /// True when the value lies within a small tolerance of zero, so rounding noise counts as zero.
    /// </summary>
    public static bool IsZero(this double value) => Math.Abs(value) < _ZeroTolerance;

    /// <summary>
    /// Appends the English ordinal suffix, e.g. 1 -> "1st", 12 -> "12th", 23 -> "23rd".
    /// </summary>
    public static string ToOrdinal(this int number)
    {
        int lastTwoDigits = Math.Abs(number % 100);
        if (lastTwoDigits is >= 11 and <= 13) return number + "th";

        return (Math.Abs(number % 10)) switch
        {
            1 => number + "st",
            2 => number + "nd",
            3 => number + "rd",
            _ => number + "th"
        };
    }

    /// <summary>
    /// Returns the position of the value among its enum's defined values (-1 if it is undefined).
    /// </summary>
    public static int GetEnumIndex(this Enum value) => Array.IndexOf(Enum.GetValues(value.GetType()), value);

    public static bool IsNullOrEmpty<T>(this IEnumerable<T>? source) => source is null || !source.Any();
}
