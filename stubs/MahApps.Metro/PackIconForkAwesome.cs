// Stand-in for MahApps.Metro.IconPacks' PackIconForkAwesome (the MahApps.Metro.IconPacks package, not served here);
// not part of this project. Draws its Kind in the Foreground brush.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace MahApps.Metro.IconPacks;

public enum PackIconForkAwesomeKind
{
    EllipsisVertical,
}

public class PackIconForkAwesome : Control
{
    public static readonly DependencyProperty KindProperty = DependencyProperty.Register(
        nameof(Kind), typeof(PackIconForkAwesomeKind), typeof(PackIconForkAwesome),
        new FrameworkPropertyMetadata(default(PackIconForkAwesomeKind), FrameworkPropertyMetadataOptions.AffectsRender));

    public PackIconForkAwesomeKind Kind
    {
        get => (PackIconForkAwesomeKind)GetValue(KindProperty);
        set => SetValue(KindProperty, value);
    }

    protected override Size MeasureOverride(Size constraint) => new(16, 16);

    protected override void OnRender(DrawingContext drawingContext)
    {
        // EllipsisVertical: three dots, one above the other.
        double radius = RenderSize.Height / 9;
        for (int i = 0; i < 3; i++)
            drawingContext.DrawEllipse(Foreground, null, new Point(RenderSize.Width / 2, RenderSize.Height * (2 * i + 1) / 6), radius, radius);
    }
}
