namespace IxvaNor.Library.Models
{
    /// <summary>
    /// Result of a values fetch operation.
    /// </summary>
    /// <param name="Values">Values if found, empty otherwise.</param>
    /// <param name="Dates">Dates if found, empty otherwise.</param>
    /// <param name="HasData">Indicates whether the result contains any data or not.</param>
    public record FetchingResult(double[] Values, double[] Dates, bool HasData);
}
