/*
 * Names each kind of dashboard element and ends with Undefined. An unassigned value of this enum
 * is 0, so it reads as PieChart, not Undefined.
 */
using System.Diagnostics.CodeAnalysis;

namespace IxvaNor.Library.Models.Enums
{
    public enum DashboardElement
    {
        PieChart,
        PortionsGauge,
        SimpleDiagram,
        SingleValueDisplay,
        ToggleSwitch,
        ValueChangesList,
        ValueGauge,
        Annotation,
        Undefined
    }
}
