using SiMon_Classes;

namespace IxvaNor.Library.Models
{
    /// <summary>
    /// Result of a DataKonfig values fetch operation.
    /// </summary>
    /// <param name="Values">Values if found, empty otherwise.</param>
    /// <param name="Dates">Dates if found, empty otherwise.</param>
    /// <param name="Dk">Found <see cref="clsDataKonfig"/> instance.</param>
    /// <param name="HasData">Indicates whether the result contains any data or not.</param>
    public record DataKonfigFetchingResult(double[] Values, double[] Dates, clsDataKonfig Dk, bool HasData);
}
