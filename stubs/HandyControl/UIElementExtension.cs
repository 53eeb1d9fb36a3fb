// Stand-in for HandyControl's UIElement extensions (the HandyControl package, not served here); not part of this project.
using System.Windows;

namespace HandyControl.Tools.Extension;

public static class UIElementExtension
{
    public static void Show(this UIElement element) => element.Visibility = Visibility.Visible;
}
