/*
 * Maps a one-based month number to the current culture's month name, with a dash for non-int or
 * out-of-range input.
 */
using System.Globalization;
using System.Windows.Data;

namespace IxvaNor.Library.Utilites.Converter;

public class MonthIntToNameConverter : IValueConverter
{
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        Int32 month;

        if (value is int) { month = (int)value; }
        else { return ("-"); };

        // Shifts to a zero-based index: 3 becomes 2, the third name.
        month--;

        if (month < 0 || month > 12) return ("-");

        return DateTimeFormatInfo.CurrentInfo.MonthNames.GetValue(month) ?? "-";
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
        return "";
    }
}
