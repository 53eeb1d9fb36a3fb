using IxvaNor.Library.Services;

namespace IxvaNor.Library.Models
{
    /// <summary>
    /// Result of a Formula values fetch operation.
    /// </summary>
    /// <param name="Values">Values if found, empty otherwise.</param>
    /// <param name="Dates">Dates if found, empty otherwise.</param>
    /// <param name="Formula">Found <see cref="FormulaInstance"/> instance.</param>
    /// <param name="HasData">Indicates whether the result contains any data or not.</param>
    public record FormulaFetchingResult(double[] Values, double[] Dates, FormulaInstance Formula, bool HasData);
}
