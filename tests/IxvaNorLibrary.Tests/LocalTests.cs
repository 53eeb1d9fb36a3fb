/*
 * Checks the IxvaNor library features that run without a host: CSV import through DataHandler,
 * charting a saved CSV, a layout JSON round trip, CSV export, switching language, storing formula
 * templates, and the meter analysis table and average year. The chart and meter tests use the
 * headless TestChart and TestMeterAnalysis. Each test undoes what it writes, such as files, the
 * data folder and stored settings, in a finally block. The shared singletons (DataHandler,
 * FormulaProvider, LanguageProvider, AppSettings) are reset or set back to English and empty, so
 * that the order of tests does not matter.
 */
using System.Drawing;
using CommunityToolkit.Mvvm.Messaging;
using IxvaNor.Library;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using ScottPlot.Plottables;
using SiMon_Classes;
using SiMon_Common.Services;
using SiMon_Common.Utility;
using Xunit;

namespace IxvaNorLibrary.Tests;

/// <summary>The jobs that need no host: CSV import and export, layouts, language, formula templates.</summary>
public class LocalTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new class instance for every test and disposes it afterwards, so each test's
    /// GetInstance call gets a fresh DataHandler.
    /// </summary>
    public void Dispose() => DataHandler.ResetInstance();

    [Fact]
    public async Task CsvImport_ReadsTwentyFourHourTimes_AndCopiesTheFileOnFirstAdd()
    {
        // The folder sits under the common application data path, and the test expects the first
        // add to copy the CSV into its Data_Sources subfolder.
        string name = "test-" + Guid.NewGuid(), folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ValueViewer");
        // Recorded before the import so that cleanup deletes only the copied file when the folder
        // already existed, and the whole folder when the import created it.
        bool folderExisted = Directory.Exists(folder);
        // The header starts with '#', fields are split by ';' and "2,5" uses a decimal comma,
        // which the test expects to be read as 2.5.
        var csv = new CsvImportData("#Timestamp;Value\n2024-01-01 11:30:00;1\n2024-01-01 12:30:00;2,5\n2024-01-01 13:30:00;3", null!, name: name);
        // 11:30, 12:30 and 13:30 on 2024-01-01, so a 13:30 row read as 1:30 would fail the
        // comparison.
        var times = new[] { 11, 12, 13 }.Select(h => new DateTime(2024, 1, 1, h, 30, 0)).ToArray();
        try
        {
            // Fetching from the first time to the last time covers all three rows.
            var read = await DataHandler.GetInstance(null).TryAddAndFetch(csv, times[0], times[2], null, new WeakReferenceMessenger(), CancellationToken.None);

            // Xs hold OLE Automation dates (days since 1899-12-30 as doubles), hence the ToOADate
            // conversion.
            Assert.Equal(times.Select(t => t.ToOADate()), csv.Xs);
            Assert.Equal([1, 2.5, 3], csv.Ys);
            // After the first add, SourcePath points at the copy, which is named after the
            // import's name.
            Assert.Equal(Path.Combine(folder, "Data_Sources", name + ".csv"), csv.SourcePath);
            Assert.Equal(csv.Xs, read.Dates);
            Assert.Equal(csv.Ys, read.Values);
        }
        finally
        {
            if (folderExisted) File.Delete(Path.Combine(folder, "Data_Sources", name + ".csv"));
            else if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }
    }

    [Fact]
    public async Task Chart_DrawsACsvThatCoversItsWindow()
    {
        // The rows at 10:00 and 14:00 lie outside the 11:00–13:00 chart window on both sides, so
        // the data covers the whole window.
        string file = Path.GetTempFileName(), content = "#Timestamp;Value\n2024-01-01 10:00:00;1\n2024-01-01 12:00:00;2,5\n2024-01-01 14:00:00;3";
        File.WriteAllText(file, content);
        // The import is marked as saved, with its source path set to the temp file that holds the
        // same text.
        var csv = new CsvImportData(content, null!, name: "csv-" + Guid.NewGuid(), sourcePath: file) { IsSaved = true };
        var chart = new TestChart(new Cache(), null, new DiagramData())
        {
            DateFrom = new(new DateTime(2024, 1, 1, 11, 0, 0), null!, null, true),
            DateTo = new(new DateTime(2024, 1, 1, 13, 0, 0), null!, null, true),
        };
        chart.AddData(csv);

        // The test expects all three values to be plotted, including the two rows outside the
        // window.
        await chart.RegeneratePlot(false);

        var container = Assert.Single(chart.SignalPlots);
        // The container's plottable must actually be on the headless plot, not only tracked in
        // SignalPlots.
        Assert.Contains(container.Plottable, chart.PlotControl.Plot.GetPlottables());
        Assert.Equal([1, 2.5, 3], container.Ys);
        File.Delete(file);
    }

    [Fact]
    public void Layout_SavedAsJson_LoadsIntoANewChart()
    {
        var from = new DateTime(2024, 5, 1, 10, 0, 0);
        // Bar chart on and line chart off, so a load that fell back to the default chart type
        // would fail the first assertion.
        var chart = new TestChart(new Cache(), null, new DiagramData { IsLineChart = false, IsBarChart = true }) { Title = "Hall", DateFrom = new(from, null!, null, true) };
        chart.DataKonfigs.Add(new clsDataKonfig { sName = "a" });
        // The assertion below expects this (color, false, true) entry to load with Visibility true
        // and Linear false.
        chart.SignalVisuals["a"] = (Color.FromArgb(255, 10, 20, 30), false, true);
        chart.Lines.Add(new HorizontalLine { Y = 5 });

        // InitializeData takes a snapshot of the chart, and LoadDiagramDataFromJson must give back
        // exactly one entry.
        var json = FileHandler.SaveToJson([DiagramData.InitializeData(chart)]);
        var data = Assert.Single(FileHandler.LoadDiagramDataFromJson(json));
        var loaded = new TestChart(new Cache(), null, data);
        // The data goes to the constructor and then to InitializeFromData, which the test relies
        // on to apply the title, series, visuals, dates and lines.
        loaded.InitializeFromData(data);

        Assert.Equal(("Hall", true, false), (loaded.Title, loaded.IsBarChart, loaded.IsLineChart));
        Assert.Equal("a", Assert.Single(loaded.DataKonfigs).sName);
        // Colors are compared with ToArgb because Color equality also compares the name and
        // known-color state, not only the channels.
        Assert.Equal((Color.FromArgb(255, 10, 20, 30).ToArgb(), true, false), (loaded.SignalVisuals["a"].Color.ToArgb(), loaded.SignalVisuals["a"].Visibility, loaded.SignalVisuals["a"].Linear));
        Assert.Equal((true, from), (loaded.DateFrom.IsAbsolute, loaded.DateFrom.AbsoluteDateTime));
        // DateTo was never set, so it must still be relative after the round trip.
        Assert.False(loaded.DateTo.IsAbsolute);
        Assert.Equal(5, Assert.Single(loaded.Lines).Y);
    }

    [Fact]
    public async Task CsvExport_WritesHeaderDescriptionAndRows()
    {
        string file = Path.GetTempFileName();
        try
        {
            // Each row is a preformatted timestamp string and a double, and the description is
            // passed last.
            await FileHandler.SaveToCsv([("2024-05-01 10:00:00", 1.5), ("2024-05-01 10:01:00", -2)], file, CancellationToken.None, "Hall temperature");
            // The description becomes a second '#' line, and values are written with a '.' decimal
            // point and no trailing zeros, e.g. -2 rather than -2.0.
            Assert.Equal(["#Timestamp;Value", "#Hall temperature", "2024-05-01 10:00:00;1.5", "2024-05-01 10:01:00;-2"], File.ReadAllLines(file));
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void ChangeLanguage_ToGerman_ChangesTheTexts()
    {
        try
        {
            AppSettings.ChangeLanguage(AppLanguage.Deutsch);
            // Switching to German changes both a text and the culture name that CurrentLanguage
            // reports.
            Assert.Equal(("Abbrechen", "de-DE"), (LanguageProvider.Instance.VVcancel, LanguageProvider.Instance.CurrentLanguage));
            AppSettings.ChangeLanguage(AppLanguage.English);
            Assert.Equal("Cancel", LanguageProvider.Instance.VVcancel);
        }
        finally { AppSettings.ChangeLanguage(AppLanguage.English); }
    }

    [Fact]
    public async Task FormulaTemplates_AreStoredAndReadBackAtTheNextStart()
    {
        // The stored-setting key under which the templates are saved.
        const string key = "formula_templates_id";
        var storage = new DefaultLocalStorageService(new DefaultCredentialService(null!));
        // The earlier value is kept so the finally block can restore it.
        string before = await storage.GetStoredStringSetting(key, "");
        try
        {
            // An empty JSON string and a reset make the new provider start with no templates.
            AppSettings.FormulaTemplatesJson = "";
            FormulaProvider.ResetInstance();
            var provider = FormulaProvider.GetInstance(storage);
            Assert.True(provider.AddFormula("[a]*2+[b]"));
            Assert.True(provider.SaveFormulasLocally());

            // As BootLoader.LoadLocalSettings at the next start (the store is not awaited by SaveFormulasLocally).
            for (int i = 0; i < 50 && AppSettings.FormulaTemplatesJson == ""; i++, await Task.Delay(100))
                AppSettings.FormulaTemplatesJson = await storage.GetStoredStringSetting(key, "");
            // A new provider is expected to load the templates from FormulaTemplatesJson, which
            // the loop above has filled from storage.
            FormulaProvider.ResetInstance();
            var template = Assert.Single(FormulaProvider.GetInstance(storage).Formulas);

            // BracketlessFormula drops the square brackets, so "[a]*2+[b]" becomes "a*2+b", and
            // Variables lists a then b.
            Assert.Equal(("[a]*2+[b]", "a*2+b", false), (template.Formula, template.BracketlessFormula, template.HasError));
            Assert.Equal(["a", "b"], template.Variables);
            // Only arithmetic of numbers, the variables and System.Math compiles; other code is an error.
            Assert.False(provider.CreateAndValidateTemplate("Math.Sqrt([a])*2").HasError);
            Assert.True(provider.CreateAndValidateTemplate("[a]+System.IO.Directory.GetFiles(\"/\").Length").HasError);
            Assert.True(provider.CreateAndValidateTemplate("[a]; System.IO.File.Delete(\"x\")").HasError);
        }
        finally
        {
            FormulaProvider.ResetInstance();
            AppSettings.FormulaTemplatesJson = "";
            // When there was no earlier value, the row is deleted from the string table, because
            // storing "" would still leave a row behind.
            if (before != "") await storage.StoreStringSetting(key, before);
            else await (await SQLiteLocalStorageHandler.Instance).DBConn.Table<clsStringStringKeyVal>().DeleteAsync(x => x.Key == key);
        }
    }

    [Fact]
    public void MeterAnalysis_AllTimeTablePutsEachMetersValuesUnderTheirOwnDates()
    {
        var start = new DateTime(2024, 1, 1);
        // A daily summed meter for 2024 whose values fall on consecutive days, starting firstDay
        // days after January 1.
        MeterBarWrapper Meter(string name, int firstDay, double[] values) => new(
            new MeterInstance(new MeterBasis(new clsDataKonfig { sName = name }), 2024, 1, null, Aggregation.Sum, AggregationLevel.Daily, AggregationWeekdays.AllDays),
            new FetchingResult(values, [.. values.Select((_, i) => start.AddDays(firstDay + i).ToOADate())], true), null!);
        var analysis = new TestMeterAnalysis { SelectedAggregationLevel = AggregationLevel.Daily };

        // Meter "a" covers January 1–2 and meter "b" covers January 2–3, so together they span
        // three dates.
        analysis.ShowAllTime([Meter("a", 0, [1, 2]), Meter("b", 1, [5, 6])]);

        // Three leading columns plus one column per distinct date: 3 + 3 = 6.
        Assert.Equal(6, analysis.MeterDataTable.Columns.Count);
        // Each meter is a row, its values are stored as strings, and a date it has no value for
        // holds DBNull.
        Assert.Equal(["1", "2", DBNull.Value], analysis.MeterDataTable.Rows[0].ItemArray[3..]);
        Assert.Equal([DBNull.Value, "5", "6"], analysis.MeterDataTable.Rows[1].ItemArray[3..]);
    }

    [Fact]
    public void MeterAverages_PutTheFirstHourOfTheYearInTheFirstSlot_AndAnEmptyRangePassesTheConstraint()
    {
        var jan1 = new DateTime(2024, 1, 1);
        // Two hourly readings, at 00:00 and 01:00 on January 1.
        var year = MeterCalculationsProvider.CreateAverageYear([5, 7], [jan1.ToOADate(), jan1.AddHours(1).ToOADate()], AggregationLevel.Hourly);
        // The first hour goes into slot 0 and the second into slot 1, and an hour without data
        // reads 0.
        Assert.Equal([5, 7, 0], year.Values[..3]);

        // An active constraint given empty input returns empty values rather than failing.
        Assert.Empty(new ValidDataConstraint { IsActive = true }.ValidateValues(new([], [], false)).Values);
    }
}
