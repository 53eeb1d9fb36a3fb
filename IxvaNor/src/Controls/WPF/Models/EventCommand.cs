using System.Windows.Controls.Primitives;

namespace IxvaNor.Controls.WPF.Models;

/// <summary>
/// Runs a command with the event's arguments when the element raises MouseMove or Click; the drag
/// and add commands of the controls take those arguments.
/// </summary>
public static class EventCommand
{
    public static readonly DependencyProperty MouseMoveProperty = DependencyProperty.RegisterAttached("MouseMove", typeof(ICommand), typeof(EventCommand),
        new PropertyMetadata(null, (d, e) => { if (e.OldValue == null) ((UIElement)d).MouseMove += (s, args) => Run(GetMouseMove(d), args); }));

    public static readonly DependencyProperty ClickProperty = DependencyProperty.RegisterAttached("Click", typeof(ICommand), typeof(EventCommand),
        new PropertyMetadata(null, (d, e) => { if (e.OldValue == null) ((ButtonBase)d).Click += (s, args) => Run(GetClick(d), args); }));

    public static ICommand? GetMouseMove(DependencyObject d) => (ICommand?)d.GetValue(MouseMoveProperty);
    public static void SetMouseMove(DependencyObject d, ICommand? value) => d.SetValue(MouseMoveProperty, value);
    public static ICommand? GetClick(DependencyObject d) => (ICommand?)d.GetValue(ClickProperty);
    public static void SetClick(DependencyObject d, ICommand? value) => d.SetValue(ClickProperty, value);

    private static void Run(ICommand? command, EventArgs args)
    {
        if (command?.CanExecute(args) == true)
            command.Execute(args);
    }
}
