// Stand-in for HandyControl's Screenshot (the HandyControl package, not served here); not part of this project.
// Only its Snapped event is used: the ValueViewer copies each snapped image to the clipboard.
using System;
using System.Windows.Media;
using HandyControl.Data;

namespace HandyControl.Controls;

public class Screenshot
{
    public static event EventHandler<FunctionEventArgs<ImageSource>>? Snapped;
}
