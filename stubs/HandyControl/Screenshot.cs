// Stand-in for HandyControl's Screenshot (the HandyControl package, not served here); not part of this project.
// Start() snaps the active window of the application and hands the image to the Snapped handlers.
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using HandyControl.Data;

namespace HandyControl.Controls;

public class Screenshot
{
    public static event EventHandler<FunctionEventArgs<ImageSource>>? Snapped;

    public void Start()
    {
        if (Application.Current?.Windows.OfType<Window>().FirstOrDefault(w => w.IsActive) is not { } window) return;
        var dpi = VisualTreeHelper.GetDpi(window);
        var bitmap = new RenderTargetBitmap((int)(window.ActualWidth * dpi.DpiScaleX), (int)(window.ActualHeight * dpi.DpiScaleY),
            dpi.PixelsPerInchX, dpi.PixelsPerInchY, PixelFormats.Pbgra32);
        bitmap.Render(window);
        Snapped?.Invoke(this, new FunctionEventArgs<ImageSource>(bitmap));
    }
}
