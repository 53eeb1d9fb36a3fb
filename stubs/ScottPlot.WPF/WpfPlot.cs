// Stand-in for ScottPlot.WPF's WpfPlot (the ScottPlot.WPF package, not served here); not part of this project.
// A WPF control that holds a ScottPlot Plot, renders it (through its Multiplot, whose last render the mouse input
// looks up) to a bitmap on Refresh and draws that bitmap, and passes its mouse input to the UserInputProcessor as the
// package's control does.
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ScottPlot.Interactivity;
using ScottPlot.Interactivity.UserActions;
using MouseButton = System.Windows.Input.MouseButton;

namespace ScottPlot.WPF;

public class WpfPlot : Control, IPlotControl
{
    private BitmapImage? _Image;

    public Plot Plot { get; private set; } = new();
    public IMultiplot Multiplot { get; set; }
    public UserInputProcessor UserInputProcessor { get; }
    public IPlotMenu? Menu { get; set; }
    public SkiaSharp.GRContext GRContext => null!;
    public float DisplayScale { get; set; }

    public WpfPlot()
    {
        Plot.PlotControl = this;
        Multiplot = new Multiplot(Plot);
        UserInputProcessor = new UserInputProcessor(this);
        Menu = new WpfPlotMenu(this);
        DisplayScale = DetectDisplayScale();
    }

    public float DetectDisplayScale() => (float)VisualTreeHelper.GetDpi(this).DpiScaleX;

    public void Reset() => Reset(new Plot());

    public void Reset(Plot plot)
    {
        Plot = plot;
        plot.PlotControl = this;
        Multiplot.Reset(plot);
    }

    /// <summary>
    /// This stub renders the multiplot to PNG bytes, decodes them into a frozen bitmap that
    /// OnRender draws, and skips the render while the control has no size. ScottPlot.WPF instead
    /// draws the plot straight onto a SkiaSharp surface when it repaints.
    /// </summary>
    public void Refresh()
    {
        int width = (int)(ActualWidth * DisplayScale), height = (int)(ActualHeight * DisplayScale);
        if (width < 1 || height < 1) return;
        using var image = Multiplot.Render(width, height);
        _Image = ToBitmap(image.GetImageBytes(ImageFormat.Png));
        InvalidateVisual();
    }

    public void ShowContextMenu(Pixel position) => Menu?.ShowContextMenu(position);

    public void SetCursor(ScottPlot.Cursor cursor) => Cursor = cursor switch
    {
        ScottPlot.Cursor.No => Cursors.No,
        ScottPlot.Cursor.Wait => Cursors.Wait,
        ScottPlot.Cursor.Hand => Cursors.Hand,
        ScottPlot.Cursor.Cross => Cursors.Cross,
        ScottPlot.Cursor.SizeAll => Cursors.SizeAll,
        ScottPlot.Cursor.SizeNorthSouth => Cursors.SizeNS,
        ScottPlot.Cursor.SizeWestEast => Cursors.SizeWE,
        _ => Cursors.Arrow,
    };

    internal static BitmapImage ToBitmap(byte[] png)
    {
        var bitmap = new BitmapImage();
        bitmap.BeginInit();
        bitmap.CacheOption = BitmapCacheOption.OnLoad;
        bitmap.StreamSource = new MemoryStream(png);
        bitmap.EndInit();
        bitmap.Freeze();
        return bitmap;
    }

    protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
    {
        base.OnRenderSizeChanged(sizeInfo);
        Refresh();
    }

    protected override void OnRender(DrawingContext drawingContext)
    {
        // The transparent fill keeps the whole area hit-testable for the mouse events.
        drawingContext.DrawRectangle(Brushes.Transparent, null, new Rect(RenderSize));
        if (_Image != null) drawingContext.DrawImage(_Image, new Rect(RenderSize));
    }

    private Pixel ToPixel(MouseEventArgs e)
    {
        var position = e.GetPosition(this);
        return new Pixel((float)(position.X * DisplayScale), (float)(position.Y * DisplayScale));
    }

    protected override void OnMouseDown(MouseButtonEventArgs e)
    {
        base.OnMouseDown(e);
        CaptureMouse();
        Pixel pixel = ToPixel(e);
        IUserAction? action = e.ChangedButton switch
        {
            MouseButton.Left => new LeftMouseDown(pixel),
            MouseButton.Right => new RightMouseDown(pixel),
            MouseButton.Middle => new MiddleMouseDown(pixel),
            _ => null,
        };
        if (action != null) UserInputProcessor.Process(action);
    }

    protected override void OnMouseUp(MouseButtonEventArgs e)
    {
        base.OnMouseUp(e);
        ReleaseMouseCapture();
        Pixel pixel = ToPixel(e);
        IUserAction? action = e.ChangedButton switch
        {
            MouseButton.Left => new LeftMouseUp(pixel),
            MouseButton.Right => new RightMouseUp(pixel),
            MouseButton.Middle => new MiddleMouseUp(pixel),
            _ => null,
        };
        if (action != null) UserInputProcessor.Process(action);
    }

    protected override void OnMouseMove(MouseEventArgs e)
    {
        base.OnMouseMove(e);
        UserInputProcessor.Process(new ScottPlot.Interactivity.UserActions.MouseMove(ToPixel(e)));
    }

    protected override void OnMouseWheel(MouseWheelEventArgs e)
    {
        base.OnMouseWheel(e);
        Pixel pixel = ToPixel(e);
        UserInputProcessor.Process(e.Delta > 0 ? new MouseWheelUp(pixel) : new MouseWheelDown(pixel));
    }
}
