using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using IxvaNor.Library.Models;
using IxvaNor.Library.Services;
using IxvaNor.Library.ViewModels.Base;
using ScottPlot;
using SiMon_Classes;

namespace IxvaNorLibrary.Tests;

/// <summary>
/// IxvaNor.Library's chart as IxvaNor's ScottPlotControlViewModel builds it, on a headless plot control instead of the WPF control; the
/// window-only members (clipboard, pop-out, mouse events, feature tour) do nothing.
/// </summary>
internal sealed class TestChart(clsCacheBase cache, IWebsocketSender? sender, DiagramData data)
    : ScottPlotControlViewModelBase(cache, sender!, data, IxvaNor.Library.Services.LanguageProvider.Instance, null!, null!, new WeakReferenceMessenger())
{
    protected override void CopyToClipboard() { }
    protected override void OpenInNewWindow() { }
    public override void UnregisterPlotEvents(IPlotControl plotControl) { }
    public override void RegisterPlotEvents(IPlotControl plotControl) { }
    protected override IPlotControl CreateEmptyPlotContol() => new HeadlessPlot();
    protected override void GoNextIf(string matchingID) { }
}

/// <summary>A plot control without a window or menu (ScottPlot's MockPlotControl throws on Menu).</summary>
internal sealed class HeadlessPlot : IPlotControl
{
    public HeadlessPlot()
    {
        Plot.PlotControl = this;
        Multiplot = new Multiplot(Plot);
        UserInputProcessor = new(this);
    }

    public Plot Plot { get; private set; } = new();
    public IMultiplot Multiplot { get; set; }
    public SkiaSharp.GRContext? GRContext => null;
    public IPlotMenu? Menu { get; set; }
    public ScottPlot.Interactivity.UserInputProcessor UserInputProcessor { get; }
    public float DisplayScale { get; set; } = 1;
    public void Reset() => Reset(new Plot());
    public void Reset(Plot plot) { Plot = plot; plot.PlotControl = this; Multiplot.Reset(plot); }
    public void Refresh() => Multiplot.Render(400, 300).Dispose();
    public void ShowContextMenu(Pixel position) { }
    public void SetCursor(Cursor cursor) { }
    public float DetectDisplayScale() => 1;
}

/// <summary>IxvaNor.Library's meter analysis on a headless plot control, without a cache, so it draws only what it is handed.</summary>
internal sealed class TestMeterAnalysis()
    : MeterAnalasysControlViewModelBase(new WeakReferenceMessenger(), null!, null!, IxvaNor.Library.Services.LanguageProvider.Instance, null!, null!)
{
    public void ShowAllTime(IEnumerable<MeterBarWrapper> meters)
    {
        PlotControl = new HeadlessPlot();
        AddAllTimeBarAndTable(meters);
    }
}
