/*
 * Lists the two ways values can be combined: sum or median.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum Aggregation
    {
        Sum,
        Median
    }
}
