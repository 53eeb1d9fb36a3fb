/*
 * Shows a dash for a null binding value and passes any other value through unchanged; ConvertBack
 * returns an empty string.
 */
using System.Globalization;
using System.Windows.Data;

namespace IxvaNor.Library.Utilites.Converter;

public class IntIsNullToDashConverter : IValueConverter
{
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        if (value == null) return ("-");
        else return value;
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
        return "";
    }
}
