// Stand-in for ScottPlot.WPF's WpfPlotMenu (the ScottPlot.WPF package, not served here); not part of this project.
// The right-click menu of a WpfPlot, shown as a WPF ContextMenu, and the plot's copy and new-window actions.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ScottPlot.WPF;

public class WpfPlotMenu : IPlotMenu
{
    private readonly WpfPlot _WpfPlot;

    public List<ContextMenuItem> ContextMenuItems { get; } = [];

    public WpfPlotMenu(WpfPlot wpfPlot)
    {
        _WpfPlot = wpfPlot;
        Reset();
    }

    public void Reset()
    {
        Clear();
        Add("Copy to Clipboard", CopyImageToClipboard);
        Add("Open in New Window", OpenInNewWindow);
    }

    public void Clear() => ContextMenuItems.Clear();

    public void Add(string label, Action<Plot> action) => ContextMenuItems.Add(new() { Label = label, OnInvoke = action });

    public void AddSeparator() => ContextMenuItems.Add(new() { IsSeparator = true });

    public void ShowContextMenu(Pixel pixel)
    {
        var menu = new ContextMenu { PlacementTarget = _WpfPlot, Placement = PlacementMode.MousePoint };
        foreach (var item in ContextMenuItems)
        {
            if (item.IsSeparator) { menu.Items.Add(new Separator()); continue; }
            var menuItem = new MenuItem { Header = item.Label };
            menuItem.Click += (s, e) => item.OnInvoke(_WpfPlot.Plot);
            menu.Items.Add(menuItem);
        }
        menu.IsOpen = true;
    }

    public void OpenInNewWindow(Plot plot)
    {
        double width = _WpfPlot.ActualWidth > 0 ? _WpfPlot.ActualWidth : 800;
        double height = _WpfPlot.ActualHeight > 0 ? _WpfPlot.ActualHeight : 600;
        var image = new System.Windows.Controls.Image
        {
            Source = WpfPlot.ToBitmap(plot.GetImageBytes((int)(width * _WpfPlot.DisplayScale), (int)(height * _WpfPlot.DisplayScale), ImageFormat.Png)),
        };
        new Window { Content = image, Width = width, Height = height }.Show();
    }

    public static void CopyImageToClipboard(Plot plot)
    {
        PixelRect rect = plot.LastRender.FigureRect;
        Clipboard.SetImage(WpfPlot.ToBitmap(plot.GetImageBytes((int)rect.Width, (int)rect.Height, ImageFormat.Png)));
    }
}
