using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using IxvaNor.Library;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using IxvaNor.Library.Services;
using ScottPlot.Plottables;
using SiMon_Classes;
using SiMon_Common.Messages;
using Xunit;

namespace IxvaNorLibrary.Tests;

/// <summary>The jobs that need the host, through the viewer session of <see cref="LoopbackHost"/>.</summary>
public class HostTests : IClassFixture<LoopbackHost>, IDisposable
{
    private readonly Cache _Cache;
    private readonly IWebsocketSender _Sender;
    private readonly IMessenger _Messenger;

    public HostTests(LoopbackHost host)
    {
        (_Cache, _Sender, _Messenger) = (host.Cache, host.Sender, host.Messenger);
        // As MainViewModel.LoadConfigData at each login.
        _Cache.NewDKCacheDictionary.Clear();
        Assert.True(_Sender.SendInitRequestAndWaitForAnswerAsync(CancellationToken.None, 10).Result);
    }

    public void Dispose()
    {
        _Messenger.UnregisterAll(this);
        DataHandler.ResetInstance();
        AppSettings.MaximumValuesPerFetch = 3500;
    }

    [Fact]
    public async Task InitAnswer_FillsTheCache_AndTellsTheApplication()
    {
        clsCacheBase? initialised = null;
        _Messenger.Register<ApplicationCacheHasBeenInitialisedMessage>(this, (_, m) => initialised = m.Cache);
        _Cache.NewDKCacheDictionary.Clear();
        Assert.True(await _Sender.SendInitRequestAndWaitForAnswerAsync(CancellationToken.None, 10));

        Assert.Same(_Cache, initialised);
        Assert.Equal(["109", "90"], new[] { "a", "b" }.Select(x => _Cache.GetDKFromCacheBySname(x)?.LastValue));
    }

    [Fact]
    public async Task DataHandler_FetchesAWindowInParts_AndAnswersASmallerOneFromItsChunk()
    {
        var dk = _Cache.GetDKFromCacheBySname("a")!;
        dk.timePeriod = DataKonfigTimeperiod.Minute;
        AppSettings.MaximumValuesPerFetch = 3;
        var progress = new List<double>();
        _Messenger.Register<BusyProgressMessage>(this, (_, m) => progress.Add(m.Value));
        var handler = DataHandler.GetInstance(null);

        var all = await handler.TryAddAndFetch(dk, "a", LoopbackHost.Start, LoopbackHost.Start.AddMinutes(10), _Sender, _Messenger, CancellationToken.None);
        var part = await handler.TryGetTimeSpan("a", LoopbackHost.Start.AddMinutes(2), LoopbackHost.Start.AddMinutes(5), null, _Messenger, CancellationToken.None);

        Assert.Equal(Enumerable.Range(100, 10).Select(v => (double)v), all.Values);
        Assert.Equal(Enumerable.Range(0, 10).Select(i => LoopbackHost.Start.AddMinutes(i).ToOADate()), all.Dates);
        Assert.Equal([33, 66, 100], progress);
        Assert.Equal([102, 103, 104, 105], part.Values);
    }

    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public async Task Formula_AddsTwoSeriesMinuteByMinute(bool matchOnlyOnExistingValues)
    {
        var template = FormulaProvider.GetInstance(null!).CreateAndValidateTemplate("[a]+[b]");
        var formula = new FormulaInstance("[a]+[b]", template, matchOnlyOnExistingValues, ValueMatchingType.Minute, ["a", "b"]);

        var result = await DataHandler.GetInstance(null).TryAddAndFetch(formula, formula.Name, LoopbackHost.Start, LoopbackHost.Start.AddMinutes(10), _Sender, _Messenger, CancellationToken.None);

        Assert.Equal(Enumerable.Range(0, 10).Select(i => 100.0 + 11 * i), result.Values);
        Assert.Equal(Enumerable.Range(0, 10).Select(i => LoopbackHost.Start.AddMinutes(i)), result.Dates.Select(d => DateTime.FromOADate(d)));
    }

    [Theory]
    [InlineData("[a]*[a]+[b]")]
    [InlineData("[a]*[a]+[b] //1")] // as the provider names a second template with the same formula
    public async Task Formula_TakesARepeatedVariableOnce(string text)
    {
        var template = FormulaProvider.GetInstance(null!).CreateAndValidateTemplate(text);
        var formula = new FormulaInstance(text, template, false, ValueMatchingType.Minute, template.Variables);

        var result = await DataHandler.GetInstance(null).TryAddAndFetch(formula, formula.Name, LoopbackHost.Start, LoopbackHost.Start.AddMinutes(10), _Sender, _Messenger, CancellationToken.None);

        Assert.Equal(Enumerable.Range(0, 10).Select(i => (100.0 + i) * (100 + i) + 10 * i), result.Values);
    }

    [Fact]
    public async Task Chart_PutsTheFetchedSeriesOnItsPlot()
    {
        var chart = new TestChart(_Cache, _Sender, new DiagramData())
        {
            DateFrom = new(LoopbackHost.Start, null!, null, true),
            DateTo = new(LoopbackHost.Start.AddMinutes(5), null!, null, true),
        };
        chart.AddData(_Cache.GetDKFromCacheBySname("a")!);

        await chart.RegeneratePlot(false);

        var container = Assert.Single(chart.SignalPlots);
        var signal = Assert.IsType<SignalXY>(container.Plottable);
        Assert.Contains(signal, chart.PlotControl.Plot.GetPlottables());
        Assert.Equal([100, 101, 102, 103, 104, 105], container.Ys);
        Assert.Equal(LoopbackHost.Start.AddMinutes(5).ToOADate(), signal.GetAxisLimits().Right);
        Assert.Equal((100, 105), (container.MinMaxAvarage.Item1, container.MinMaxAvarage.Item2));
    }

    [Fact]
    public void ReloadRequest_EndsWithTheHostsStartUpValue_OrWhenCancelled()
    {
        var sender = (clsWebsocketSenderBase)_Sender;
        Assert.True(sender.SendReloadHostRequestAndWaitUntilFinished(CancellationToken.None, 10));
        Assert.Equal("1", _Cache.xNetDKOnStartUp.LastValue);
        Assert.False(sender.SendReloadHostRequestAndWaitUntilFinished(new CancellationToken(true), 10));
    }

    [Fact]
    public void ImageRequest_FillsTheCachedImagesWithTheHostsBinaries()
    {
        var images = _Cache.CachedImages.ToList();
        Assert.True(_Sender.RequestImageBinariesAndWaitForAnswer(images, CancellationToken.None, 10));
        Assert.Equal([[1, 2, 3], [4, 5]], images.Select(i => i.Binary));
    }

    [Fact]
    public async Task MeterAnalysis_TurnsHourlyReadingsIntoDailyConsumption()
    {
        var meter = new MeterInstance(new MeterBasis(_Cache.GetDKFromCacheBySname("Meter")!), 2024, 5, null, Aggregation.Sum, AggregationLevel.Daily, AggregationWeekdays.AllDays);
        var dk = MeterCalculationsProvider.GetDataKonfigForAggregationLevel(meter.MeterBasis.BaseDataKonfig, meter.AggregationLevel, true, _Cache)!;
        var (from, to) = MeterCalculationsProvider.GetFromToDateFromSelection(meter.SelectedYear, meter.SelectedMonth, meter.SelectedDay)!.Value;

        var readings = await DataHandler.GetInstance(null).TryAddAndFetch(dk, dk.sName, from, to, _Sender, _Messenger, CancellationToken.None);
        var daily = MeterCalculationsProvider.CalculateMeterValues(readings, meter, from, to);

        Assert.Equal([24, 48, 72, .. new double[28]], daily.Values);
        Assert.Equal(Enumerable.Range(0, 31).Select(d => new DateTime(2024, 5, 1).AddDays(d).ToOADate()), daily.Dates);
    }
}
