/*
 * Chooses a WPF data template by the runtime type of each item, using the three assignable
 * template properties; other items go to the base selector.
 */
using IxvaNor.Controls.WPF.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace IxvaNor.Library.Utilites.TemplateSelector;

public class AnalysationElementTemplateSelector : DataTemplateSelector
{
    public DataTemplate ScottPlotTemplate { get; set; } = default!;
    public DataTemplate DashboardTemplate { get; set; } = default!;
    public DataTemplate MeterAnalasysTemplate { get; set; } = default!;

    public override DataTemplate SelectTemplate(object item, DependencyObject container)
    {
        // Type patterns also match derived types, so a subclass gets its base view model's
        // template.
        return item switch
        {
            ScottPlotControlViewModel => ScottPlotTemplate,
            DashControlViewModel => DashboardTemplate,
            MeterAnalasysControlViewModel => MeterAnalasysTemplate,
            _ => base.SelectTemplate(item, container),
        };
    }
}
