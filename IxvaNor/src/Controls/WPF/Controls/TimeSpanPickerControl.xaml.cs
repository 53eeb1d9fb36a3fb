/*
 * Code-behind for a time-span picker that restricts the From and To text boxes to integers.
 * Focusing a date picker switches that end of the span to absolute time.
 */
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library;
using IxvaNor.Library.Services;

namespace IxvaNor.Controls.WPF.Controls;

public partial class TimeSpanPickerControl : UserControl
{
    public TimeSpanPickerControl() => InitializeComponent();

    /// <summary>
    /// Text that DataHandler.IsIntegerOnlyInput rejects is blocked by marking the event handled.
    /// </summary>
    private void FromTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e) => e.Handled = !DataHandler.IsIntegerOnlyInput(e.Text);

    private void ToTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e) => e.Handled = !DataHandler.IsIntegerOnlyInput(e.Text);

    private void FromDateTimePicker_GotFocus(object sender, RoutedEventArgs e)
    {
        if (DataContext is not TimeSpanPickerViewModel viewModel)
            return;

        viewModel.FromIsAbsolute = true;
    }

    private void ToDateTimePicker_GotFocus(object sender, RoutedEventArgs e)
    {
        if (DataContext is not TimeSpanPickerViewModel viewModel)
            return;

        viewModel.ToIsAbsolute = true;
    }
}
