/*
 * Turns a dashboard element into a display name for WPF bindings, picking German or English text
 * from the application's language setting. Values matching none of the checked interfaces get an
 * "unknown element type" label in the chosen language.
 */
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models.Enums;
using System.Globalization;
using System.Windows.Data;

namespace IxvaNor.Library.Utilites.Converter;

public class DashboardElementTypeToStringConverter : IValueConverter
{
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        // The language is read on each conversion, so a changed setting affects the next
        // conversion rather than earlier results.
        bool isDeutsch = (AppSettings.Language == AppLanguage.Deutsch);

        String returnString = "Unknown element type";
        if (isDeutsch) returnString = "Unbekannter Elementtyp";

        // The checks run in order and the first matching interface wins, so an object implementing
        // several gets the name of the earliest one listed.
        if (value is IAnnotationElement) { if (isDeutsch) returnString = "Anmerkung"; else returnString = "Annotation"; }
        else if (value is IPieChartElement) { if (isDeutsch) returnString = "Kuchendiagramm"; else returnString = "Pie chart"; }
        else if (value is IPortionsGaugeElement) { if (isDeutsch) returnString = "Skalenanzeige (%)"; else returnString = "Gauge (%)"; }
        else if (value is ISimpleDiagramElement) { if (isDeutsch) returnString = "Einfaches Diagramm"; else returnString = "Simple diagram"; }
        else if (value is ISingleValueDisplayElement) { if (isDeutsch) returnString = "Wertanzeige"; else returnString = "Value display"; }
        else if (value is IToggleSwitchElement) { if (isDeutsch) returnString = "Ein/Aus Anzeige"; else returnString = "Toggle display"; }
        else if (value is IValueChangesListElement) { if (isDeutsch) returnString = "Wertänderungs Liste"; else returnString = "Value changes list"; }
        else if (value is IValueGaugeElement) { if (isDeutsch) returnString = "Skalenanzeige (Werte)"; else returnString = "Gauge (values)"; }

        return returnString;
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
        return "";
    }
}
