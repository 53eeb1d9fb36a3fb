// Stand-in for MahApps.Metro's DateTimePicker (the MahApps.Metro package, not served here); not part of this project.
// A text box that shows SelectedDateTime and parses what the user types back into it when it loses focus.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")]

namespace MahApps.Metro.Controls;

public class DateTimePicker : TextBox
{
    public static readonly DependencyProperty SelectedDateTimeProperty = DependencyProperty.Register(
        nameof(SelectedDateTime), typeof(DateTime?), typeof(DateTimePicker),
        new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
            (d, e) => ((DateTimePicker)d).Text = ((DateTime?)e.NewValue)?.ToString(CultureInfo.CurrentCulture) ?? ""));

    public DateTime? SelectedDateTime
    {
        get => (DateTime?)GetValue(SelectedDateTimeProperty);
        set => SetValue(SelectedDateTimeProperty, value);
    }

    protected override void OnLostFocus(RoutedEventArgs e)
    {
        base.OnLostFocus(e);
        if (DateTime.TryParse(Text, CultureInfo.CurrentCulture, DateTimeStyles.None, out var value))
            SelectedDateTime = value;
        else
            Text = SelectedDateTime?.ToString(CultureInfo.CurrentCulture) ?? "";
    }
}
