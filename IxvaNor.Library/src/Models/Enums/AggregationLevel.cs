/*
 * Time buckets for aggregation, from None through hourly up to yearly.
 */
using System.Diagnostics.CodeAnalysis;

namespace IxvaNor.Library.Models.Enums
{
    public enum AggregationLevel
    {
        None,
        Hourly,
        Daily,
        Weekly,
        Monthly,
        Yearly
    }
}
