/*
 * Formats a double OLE Automation date as a date-and-time string in the binding's culture; the
 * fraction is the time of day, so 0.5 past a whole day shows 12:00.
 */
using System.Globalization;
using System.Windows.Data;

namespace IxvaNor.Library.Utilites.Converter;

public class OADateToDateTimeConverter : IValueConverter
{
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        // The fetching results hold their dates as OLE Automation dates.
        if (value is double date) return DateTime.FromOADate(date).ToString(culture);
        // Non-double values, null included, pass through unchanged.
        return value;
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
        return "";
    }
}
