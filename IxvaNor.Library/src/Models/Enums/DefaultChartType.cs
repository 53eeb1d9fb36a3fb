/*
 * Chart styles to choose from: line, bar, stacked line or scatter.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum DefaultChartType
    {
        Line,
        Bar,
        StackedLine,
        Scatter
    }
}
