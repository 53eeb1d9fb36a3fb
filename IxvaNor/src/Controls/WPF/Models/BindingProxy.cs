/*
 * Holds any object in the Data dependency property of a Freezable; CreateInstanceCore supplies the
 * empty proxy that WPF needs when it copies one.
 */
using System.Windows;

namespace IxvaNor.Controls.WPF.Models;

public class BindingProxy : Freezable
{
    protected override Freezable CreateInstanceCore()
    {
        return new BindingProxy();
    }

    public object Data
    {
        get => GetValue(DataProperty);
        set => SetValue(DataProperty, value);
    }

    public static readonly DependencyProperty DataProperty = DependencyProperty.Register(nameof(Data), typeof(object), typeof(BindingProxy));
}
