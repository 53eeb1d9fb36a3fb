// Stand-in for HandyControl's FunctionEventArgs<T> (the HandyControl package, not served here); not part of this project.
using System.Windows;

namespace HandyControl.Data;

public class FunctionEventArgs<T>(T info) : RoutedEventArgs
{
    public T Info { get; set; } = info;
}
