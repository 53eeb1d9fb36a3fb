// Stand-in for HandyControl's ScrollViewer (the HandyControl package, not served here); not part of this project.
// IxvaNor only needs the type (a template part); it scrolls as WPF's ScrollViewer does.
using System.Windows.Markup;

[assembly: XmlnsDefinition("https://handyorg.github.io/handycontrol", "HandyControl.Controls")]

namespace HandyControl.Controls;

public class ScrollViewer : System.Windows.Controls.ScrollViewer
{
}
