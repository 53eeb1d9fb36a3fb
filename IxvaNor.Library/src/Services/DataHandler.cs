/*
 * Keeps one shared cache of named data sources, each holding time-ranged Data segments, and
 * answers time-window requests from it. Each source is a DK configuration, a formula, a CSV import
 * or two raw arrays. TryAddAndFetch registers a source under a name and then calls TryGetTimeSpan.
 * That method merges overlapping segments, looks for a segment covering the window and returns a
 * slice of it, and only otherwise calls TryFetchTimeSpan. TryFetchTimeSpan asks the websocket, the
 * formula runner or the CSV file, stores the new segment and merges again. The remaining static
 * helpers convert value/date lists to arrays, compute statistics, binary-search, log timings, find
 * config DKs in a cache and check text input with regexes.
 */
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common.Extensions;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using GalreRio;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;

namespace IxvaNor.Library.Services
{
    public partial class DataHandler
    {
        /// <summary>
        /// The single shared instance; it is created by the first GetInstance call and stays until
        /// ResetInstance clears it.
        /// </summary>
        private static DataHandler? _Instance;
        /// <summary>
        /// Maps a caller-chosen name to its source and that source's cached segments; names are
        /// matched exactly, and the first source added under a name stays.
        /// </summary>
        private readonly Dictionary<string, DataSource> _DataSources;
        private readonly INotificationManagerService? _NotificationService;

        private DataHandler(INotificationManagerService? notificationManagerService)
        {
            _DataSources = new();
            _NotificationService = notificationManagerService;
        }

        /// <summary>
        /// The notification service passed in is used only when the instance is first created;
        /// later calls return the existing instance and ignore the argument until ResetInstance is
        /// called.
        /// </summary>
        public static DataHandler GetInstance(INotificationManagerService? notificationManagerService)
        {
            _Instance ??= new DataHandler(notificationManagerService);
            return _Instance;
        }

        /// <summary>
        /// Drops the shared instance together with its cache, so the next GetInstance builds a
        /// fresh one with whatever notification service it is given.
        /// </summary>
        public static void ResetInstance()
        {
            _Instance = null;
        }

        /// <summary>
        /// If the name is already taken, TryAddSource keeps the existing source and the fetch below
        /// is answered from that source, not from dk.
        /// </summary>
        public async Task<FetchingResult> TryAddAndFetch(clsDataKonfig dk,
                                                         string name,
                                                         DateTime from,
                                                         DateTime to,
                                                         IWebsocketSender? websocketSender,
                                                         IMessenger messenger,
                                                         CancellationToken cancellationToken)
        {
            // The boolean result is ignored on purpose, because fetching by name works whether the
            // source was just added or was already there.
            TryAddSource(dk, name);
            return await TryGetTimeSpan(name, from, to, websocketSender, messenger, cancellationToken);
        }

        public async Task<FetchingResult> TryAddAndFetch(FormulaInstance instance,
                                                         string name,
                                                         DateTime from,
                                                         DateTime to,
                                                         IWebsocketSender? websocketSender,
                                                         IMessenger messenger,
                                                         CancellationToken cancellationToken)
        {
            TryAddSource(instance, name);
            return await TryGetTimeSpan(name, from, to, websocketSender, messenger, cancellationToken);
        }

        /// <summary>
        /// The CSV overload has no separate name parameter; the import's own Name is the cache key
        /// for both adding and fetching.
        /// </summary>
        public async Task<FetchingResult> TryAddAndFetch(CsvImportData csvImportData,
                                                         DateTime from,
                                                         DateTime to,
                                                         IWebsocketSender? websocketSender,
                                                         IMessenger messenger,
                                                         CancellationToken cancellationToken)
        {
            TryAddSource(csvImportData, csvImportData.Name);
            return await TryGetTimeSpan(csvImportData.Name, from, to, websocketSender, messenger, cancellationToken);
        }

        /// <summary>
        /// Registers a fixed pair of arrays as a source; its SourceType is set inside DataSource
        /// and is not visible here.
        /// </summary>
        public async Task<FetchingResult> TryAddAndFetch(double[] xs,
                                                         double[] ys,
                                                         string name,
                                                         DateTime from,
                                                         DateTime to,
                                                         IWebsocketSender? websocketSender,
                                                         IMessenger messenger,
                                                         CancellationToken cancellationToken)
        {
            TryAddSource(xs, ys, name);
            return await TryGetTimeSpan(name, from, to, websocketSender, messenger, cancellationToken);
        }

        /// <summary>
        /// Returns false for a null config or a duplicate name; in the duplicate case the new
        /// DataSource is built and then discarded.
        /// </summary>
        public bool TryAddSource(clsDataKonfig dk, string name)
        {
            if (dk == null) return false;

            return _DataSources.TryAdd(name, new DataSource(dk));
        }

        public bool TryAddSource(FormulaInstance instance, string name)
        {
            if (instance == null) return false;

            return _DataSources.TryAdd(name, new DataSource(instance));
        }

        /// <summary>
        /// An unsaved import is first written to local storage; because it is passed by ref, the
        /// cache stores whatever object SaveDataSourceLocally leaves in csvImportData.
        /// </summary>
        public bool TryAddSource(CsvImportData csvImportData, string name)
        {
            if (csvImportData == null) return false;

            if (!csvImportData.IsSaved)
                FileHandler.SaveDataSourceLocally(ref csvImportData, name);

            return _DataSources.TryAdd(name, new DataSource(csvImportData));
        }

        /// <summary>
        /// There is no null check here, so null arrays reach the DataSource constructor as they
        /// are.
        /// </summary>
        public bool TryAddSource(double[] xs, double[] ys, string name)
        {
            return _DataSources.TryAdd(name, new DataSource(xs, ys));
        }

        /// <summary>
        /// Removes every source along with its cached data, then reports it in English or German
        /// according to AppSettings.Language.
        /// </summary>
        public void Reset()
        {
            _DataSources.Clear();

            _NotificationService?.ShowSuccess("", AppSettings.Language == AppLanguage.English ? "Cache cleared" : "Zwischengespeicherte Datenreihen gelöscht", TextNotificationArgs.Headerless);
        }

        /// <summary>
        /// Merges overlapping segments in each cached source, leaving Static sources as they were
        /// loaded.
        /// </summary>
        public void CleanUpAllSources()
        {
            foreach (var source in _DataSources.Values)
            {
                if (source.DataType == SourceType.Static) continue;

                CleanUpSource(source, _NotificationService);
            }
        }

        /// <summary>
        /// Sorts a source's segments by From and folds overlapping neighbours into one, appending
        /// to the earlier segment only the x values that lie beyond its largest x. For example,
        /// current Xs [1,2,3] and next Xs [2,3,4,5] give maxX 3 and tail {4,5}. That gives minTail
        /// 4 and index 2, so the merged arrays hold 3 + 2 = 5 points, [1,2,3,4,5]. Any exception is
        /// shown as an error notification and leaves source.Data unchanged.
        /// </summary>
        public static void CleanUpSource(DataSource source, INotificationManagerService? notificationManagerService)
        {
            try
            {
                if (source == null || source.Data.IsNullOrEmpty()) return;

                // ? perf: OrderBy.ToList statt Copy/Sort
                var dataList = source.Data
                    .OrderBy(static t => t.From)
                    .ToList();

                // The sorted list has the same count as source.Data, so this only returns again if
                // that count is zero.
                if (dataList.IsNullOrEmpty()) return;

                var cleanList = new List<Data>();

                // current is the segment being extended; it is only moved to cleanList once a
                // later segment starts after its To.
                Data current = dataList[0];

                for (int i = 1; i < dataList.Count; i++)
                {
                    var next = dataList[i];
                    if (next == null) continue;

                    // Disjoint case: next starts strictly after current ends, so current is final
                    // and next becomes the new segment to extend.
                    if (current.To < next.From)
                    {
                        cleanList.Add(current);
                        current = next;
                        continue;
                    }

                    // Overlap case: only the part of next past the last x already held by current
                    // is appended, which avoids duplicate x values.
                    double maxX = current.Xs.Max();

                    var tail = next.Xs.Where(x => x > maxX);
                    // If next adds nothing beyond current, it is dropped and current keeps its
                    // From/To unchanged.
                    if (tail.IsNullOrEmpty()) continue;

                    // Array.IndexOf returns the first position of minTail, and everything from
                    // that position on is appended. That is exactly the tail when next.Xs is
                    // ascending.
                    double minTail = tail.Min();

                    // ? wichtig: IndexOf ist O(n) ? nur einmal!
                    int index = Array.IndexOf(next.Xs, minTail);
                    if (index < 0) continue;

                    // The merged arrays need equal x and y lengths; if next's tail would give them
                    // different lengths, this pair is skipped and next is dropped.
                    int newLength = current.Xs.Length + next.Xs.Skip(index).Count();
                    int newLength2 = current.Ys.Length + next.Ys.Skip(index).Count();
                    if (newLength != newLength2) continue;

                    // ? fixed-size copy statt List
                    int len = newLength;
                    var newXs = new double[len];
                    var newYs = new double[len];

                    // Guards ensure the copies below stay within the fixed-size target arrays; a
                    // failing guard skips next without changing current.
                    if (index >= len || index >= next.Xs.Length) continue;

                    // current's points fill positions 0 to pos-1 and next's tail is copied in from
                    // pos.
                    int pos = current.Xs.Length;
                    current.Xs.CopyTo(newXs, 0);

                    var xsTail = next.Xs.Skip(index).ToArray();
                    if (xsTail.Length + pos > newXs.Length) continue;
                    xsTail.CopyTo(newXs, pos);

                    if (index >= len || index >= next.Ys.Length) continue;
                    current.Ys.CopyTo(newYs, 0);

                    var ysTail = next.Ys.Skip(index).ToArray();
                    if (ysTail.Length + pos > newYs.Length) continue;
                    ysTail.CopyTo(newYs, pos);

                    // The merged segment ends at the later of the two To values, so a short next
                    // inside a longer current never shrinks the range.
                    current.To = new DateTime(Math.Max(current.To.Ticks, next.To.Ticks), DateTimeKind.Unspecified);

                    var merged = new Data(current.From, current.To, newXs, newYs);
                    // The merged segment goes into cleanList at once and also stays as current, so
                    // later overlaps keep extending it.
                    cleanList.Add(merged);
                    current = merged;
                }

                // The last current is added at the end unless that same object is already in the
                // list.
                if (!cleanList.Contains(current))
                    cleanList.Add(current);

                source.Data = cleanList;
            }
            catch (Exception exc)
            {
                notificationManagerService?.ShowError("", "Cleaning up data while fetching failed: " + exc.Message, TextNotificationArgs.Headerless);
            }
        }

        /// <summary>
        /// A source not in the cache, or stored as null, gives an empty failed result. Otherwise
        /// cached segments are tried in order, and the first one that fully covers the window
        /// answers the request without any fetch. Pass cleanUpBefore false to search the segments
        /// without merging them first.
        /// </summary>
        public async Task<FetchingResult> TryGetTimeSpan(string name,
                                                        DateTime from,
                                                        DateTime to,
                                                        IWebsocketSender? websocketSender,
                                                        IMessenger messenger,
                                                        CancellationToken cancellationToken,
                                                        bool cleanUpBefore = true)
        {
            if (!_DataSources.TryGetValue(name, out DataSource dataSource) || dataSource == null) return new FetchingResult(Array.Empty<double>(), Array.Empty<double>(), false);

            var notificationService = _NotificationService;
            if (cleanUpBefore)
                CleanUpSource(dataSource, notificationService);

            double[]? dates = null;
            double[]? values = null;

            foreach (var data in dataSource.Data)
            {
                // A false result means this segment does not cover [from, to] or yields no
                // matching points, so the next segment is tried.
                if (!TryGetExistingValues(from, to, data, ref dates, ref values, notificationService))
                    continue;

                if (dates != null && values != null)
                    return new FetchingResult(values, dates, true);
            }

            // No cached segment covered the window, so new data is fetched and stored.
            return await TryFetchTimeSpan(dataSource, from, to, websocketSender, messenger, notificationService, cancellationToken);
        }

        /// <summary>
        /// Fetches the window in the way the source's type requires, stores the result as a new
        /// segment and returns it. FetchingResult always takes the values first and the dates
        /// second. When no branch returns data, the result is empty and failed, with a warning if
        /// the token was cancelled.
        /// </summary>
        public async Task<FetchingResult> TryFetchTimeSpan(DataSource dataSource,
                                                          DateTime from,
                                                          DateTime to,
                                                          IWebsocketSender? websocketSender,
                                                          IMessenger messenger,
                                                          INotificationManagerService notificationService,
                                                          CancellationToken token)
        {
            switch (dataSource.DataType)
            {
                case SourceType.DataKonfig:
                    if (dataSource.DataKonfigSource == null) break;

                    // Splitting is always allowed here, so long windows are fetched in several
                    // websocket requests.
                    var dkResult = await FetchAndPrepareDkData(dataSource.DataKonfigSource, from, to, websocketSender, messenger, token, true);

                    if (dkResult == null || !dkResult.HasData)
                        break;

                    var dkDates = dkResult.Dates;
                    var dkValues = dkResult.Values;

                    // The segment is stored with the requested from/to rather than the span of the
                    // returned dates, so later requests inside this window are served from the
                    // cache.
                    dataSource.Data.Add(new Data(from, to, dkDates, dkValues));
                    // Merges the new segment with any overlapping ones already cached.
                    CleanUpSource(dataSource, _NotificationService);

                    return new FetchingResult(dkValues, dkDates, true);

                case SourceType.Formula:
                    if (dataSource.FormulaInstance == null) break;

                    // The second tuple element from ExecuteCode is discarded; only the result's
                    // dates and values are used.
                    var (result, _) = await FormulaCalculator.ExecuteCode(dataSource.FormulaInstance, messenger, websocketSender, from, to, token);

                    if (result == null || !result.HasData)
                        break;

                    var formulaDates = result.Dates;
                    var formulaValues = result.Values;

                    dataSource.Data.Add(new Data(from, to, formulaDates, formulaValues));
                    CleanUpSource(dataSource, _NotificationService);

                    return new FetchingResult(formulaValues, formulaDates, true);

                // Static sources re-read the whole CSV file on every cache miss, whatever window
                // was asked for.
                case SourceType.Static:
                    var csvImportData = dataSource.CsvImportData;
                    if (csvImportData == null || csvImportData.SourcePath.IsNullOrEmpty())
                        break;

                    if (!File.Exists(csvImportData.SourcePath))
                        break;

                    var csvFile = await File.ReadAllTextAsync(csvImportData.SourcePath, token);
                    if (csvFile == null)
                        break;

                    (double[] xs, double[] ys) arrays = CsvImportData.GetDoubleArraysFromCsvContent(csvFile, notificationService);

                    double[] xs = arrays.xs;
                    double[] ys = arrays.ys;

                    if (xs.IsNullOrEmpty() || ys.IsNullOrEmpty())
                        break;

                    // Unlike the other branches, the segment's range is the data's own span
                    // (minimum to maximum x as OLE Automation dates), not the requested window.
                    var newData = new Data(DateTime.FromOADate(xs.Min()), DateTime.FromOADate(xs.Max()), xs, ys);
                    dataSource.Data.Add(newData);

                    // Keeps the parsed arrays on the import object as well as in the cached
                    // segment.
                    csvImportData.Xs = xs;
                    csvImportData.Ys = ys;

                    double[] staticDataValues = null;
                    double[] staticDataDates = null;
                    // The requested window is cut from the freshly loaded file; if the file does
                    // not fully cover it, the method falls through to the empty result.
                    if (TryGetExistingValues(from, to, newData, ref staticDataDates, ref staticDataValues, _NotificationService) && staticDataDates != null && staticDataValues != null)
                    {
                        return new FetchingResult(staticDataValues, staticDataDates, true);
                    }

                    break;

                default:
                    break;
            }

            // Cancellation only changes the notification; the returned value is the same empty
            // failed result.
            if (token.IsCancellationRequested)
                _NotificationService?.ShowWarning("", AppSettings.Language == AppLanguage.English ? "Requesting data was cancelled" : "Datenanfrage wurde abgebrochen", TextNotificationArgs.Headerless);

            return new FetchingResult(Array.Empty<double>(), Array.Empty<double>(), false);
        }

        /// <summary>
        /// Succeeds only when data's From/To fully covers [from, to] and Xs and Ys have equal
        /// length, and fills dates and values with the points between. The first point is the first
        /// x at or after from, in array order. The last is the x at or before to that lies closest
        /// to to. Example: Xs [10,11,12,13,14] with from 10.5 and to 13.2 as OA dates gives indexes
        /// 1 and 3, so three points [11,12,13] are returned. The slice is meaningful when Xs is
        /// ascending.
        /// </summary>
        private static bool TryGetExistingValues(DateTime from, DateTime to, Data data, ref double[] dates, ref double[] values, INotificationManagerService? notificationManagerService)
        {
            try
            {
                double fromAsOADate = from.ToOADate();
                double toAsOADate = to.ToOADate();
                if (data.From <= from && data.To >= to && data.Xs != null && data.Ys != null && data.Xs.Length == data.Ys.Length)
                {
                    // -1 marks "not found yet", which assumes the OA dates in Xs are not negative.
                    double closestValueBelow = -1;
                    double closestValueAbove = -1;
                    foreach (double x in data.Xs)
                    {
                        if (x >= fromAsOADate && closestValueBelow < 0)
                            closestValueBelow = x;

                        // With the -1 start, the first x not after to always qualifies, because
                        // its distance to to is smaller than to+1. Later x values replace it when
                        // they are at least as close, so equal distances go to the later point.
                        if (x <= toAsOADate && Math.Abs(toAsOADate - x) <= Math.Abs(toAsOADate - closestValueAbove))
                            closestValueAbove = x;
                    }

                    if (closestValueBelow < 0 || closestValueAbove < 0)
                        return false;

                    var lowerIndex = Array.IndexOf(data.Xs, closestValueBelow);
                    var higherIndex = Array.IndexOf(data.Xs, closestValueAbove);
                    // length counts the gaps between the two points; a negative value means the
                    // last point in range comes before the first one in the array.
                    var length = higherIndex - lowerIndex;

                    if (lowerIndex + length >= data.Xs.Length || length < 0)
                        return false;

                    // A window holding a single sample returns one-element arrays.
                    if (length == 0)
                    {
                        var dateEntry = data.Xs.GetValue(lowerIndex);
                        if (dateEntry is not double date)
                            return false;

                        var valueEntry = data.Ys.GetValue(lowerIndex);
                        if (valueEntry is not double value)
                            return false;

                        dates = new[] { date };
                        values = new[] { value };
                        return true;
                    }

                    // Take(length + 1) includes both end points.
                    dates = data.Xs.Skip(lowerIndex).Take(length + 1).ToArray();
                    values = data.Ys.Skip(lowerIndex).Take(length + 1).ToArray();
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception exc)
            {
                // Any failure is shown as an error notification and treated as "not found", so the
                // caller moves on to another segment or to a fetch.
                notificationManagerService?.ShowError("", exc.Message, TextNotificationArgs.Headerless);
                return false;
            }
        }

        /// <summary>
        /// Single-request fetch of a DK by name, without splitting or padding. Without a websocket
        /// sender nothing is requested, and the result is empty arrays still marked as successful.
        /// </summary>
        public static async Task<FetchingResult> FetchDkData(string sName, DateTime fromDate, DateTime toDate, IWebsocketSender? websocketSender, CancellationToken token)
        {
            var stopwatch = Stopwatch.StartNew();
            var logId = Guid.NewGuid();

            List<clsValueDate> dkValues = [];

            if (websocketSender != null)
            {
                // The blocking websocket request runs on a thread-pool thread, so the caller's
                // thread is not held while it waits.
                await Task.Run(() =>
                {
                    dkValues = websocketSender.RequestDiagramDataAndWaitForResult(sName, fromDate, toDate, token);
                }, token);
            }

            // The stopwatch is stopped and not restarted, since nothing else is timed after the
            // fetch.
            LogStopwatchTime(logId, $"Fetching data", stopwatch, true);

            var dateArray = GetDateTimeArray(dkValues);
            var valueArray = GetValueArray(dkValues);

            var OADates = ConvertDateTimeToDouble(dateArray);

            return new FetchingResult(valueArray, OADates, true);
        }

        /// <summary>
        /// Fetches a DK's values for the window and prepares them as OA-date and value arrays for
        /// plotting. When the estimated number of samples is above
        /// AppSettings.MaximumValuesPerFetch, the window is split into several requests. An empty
        /// answer is replaced by a flat line at the DK's last known value when that value falls at
        /// or before toDate; otherwise the result is empty and failed.
        /// </summary>
        public static async Task<DataKonfigFetchingResult> FetchAndPrepareDkData(clsDataKonfig dk, DateTime fromDate, DateTime toDate, IWebsocketSender? websocketSender, IMessenger messenger, CancellationToken token, bool splitIntoSmallerCalls = true)
        {
            var stopwatch = Stopwatch.StartNew();
            var logId = Guid.NewGuid();

            List<clsValueDate> dkValues = [];

            if (websocketSender != null)
            {
                var timeSpan = toDate.Subtract(fromDate);
                // The estimate comes from the DK's time period. For example, a 15-minute period
                // over 10 days gives 240 hours × 4 = 960 values; with a maximum of 100 that makes
                // (int)(9.6) = 9 parts.
                var maximumEstimatedValues = GetMaximumEstimatedValues(dk, timeSpan);
                var maxValuesPerFetch = AppSettings.MaximumValuesPerFetch;
                await Task.Run(() =>
                {
                    // Splitting only happens when the estimate exceeds the maximum, so the part
                    // count is at least 1 and FetchDkDataInSmallBits never divides by zero.
                    if (maximumEstimatedValues > maxValuesPerFetch && splitIntoSmallerCalls)
                        dkValues = FetchDkDataInSmallBits(dk.sName, fromDate, toDate, (int)(maximumEstimatedValues / maxValuesPerFetch), websocketSender, messenger, token);
                    else
                        dkValues = websocketSender.RequestDiagramDataAndWaitForResult(dk.sName, fromDate, toDate, token);
                }, token);
            }

            LogStopwatchTime(logId, $"Fetching data", stopwatch, true);

            var dateArray = GetDateTimeArray(dkValues);
            var valueArray = GetValueArray(dkValues);

            // prepare for scottplot
            var OADates = ConvertDateTimeToDouble(dateArray);

            if (!valueArray.IsNullOrEmpty() && !OADates.IsNullOrEmpty())
            {
                // For DKs whose onlyOnChange flag is 1, the last value is repeated at the end of
                // the window (or at the current time if the window reaches into the future), so
                // the line is drawn up to that point.
                if (dk.onlyOnChange == 1)
                {
                    valueArray = [.. valueArray, valueArray[^1]];

                    if (toDate > DateTime.Now)
                    {
                        OADates = [.. OADates, DateTime.Now.ToOADate()];
                    }
                    else
                    {
                        OADates = [.. OADates, toDate.ToOADate()];
                    }
                }
            }
            else
            {
                // No values came back for the window, so the DK's last stored value and its update
                // time are used instead.
                var lastTimestamp = dk.get_lastvalueupdate(true);
                if (lastTimestamp <= toDate)
                {
                    double lastValue = dk.get_lastvaluenumeric(true);

                    // The flat line starts at the later of the last update and fromDate and ends
                    // at toDate; both points carry the same last value.
                    OADates = lastTimestamp > fromDate ? [lastTimestamp.ToOADate(), toDate.ToOADate()] : [fromDate.ToOADate(), toDate.ToOADate()];
                    valueArray = [lastValue, lastValue];
                }
                else
                {
                    // return empty result if the last value is after the to date. Otherwise, the chart will be initialized with a wrong range of from/to
                    return new DataKonfigFetchingResult(Array.Empty<double>(), Array.Empty<double>(), dk, false);
                }
            }

            return new DataKonfigFetchingResult(valueArray, OADates, dk, true);
        }

        /// <summary>
        /// Requests the window in equal time slices one after another and concatenates the results,
        /// sending a progress message after each slice. The part count is capped at 30. For
        /// example, 0:00–10:00 in 4 parts gives 2.5-hour slices, reported as 25, 50, 75 and 100
        /// percent. On cancellation the values collected so far are returned.
        /// </summary>
        private static List<clsValueDate> FetchDkDataInSmallBits(string sName, DateTime fromDate, DateTime toDate, int parts, IWebsocketSender websocketSender, IMessenger messenger, CancellationToken token)
        {
            TimeSpan totalTime = toDate - fromDate;
            if (parts > 30) parts = 30;
            // Integer tick division can leave the slices slightly short, so the loop runs on until
            // toDate is reached, and the last slice is clamped to toDate.
            TimeSpan iterationTime = TimeSpan.FromTicks(totalTime.Ticks / parts);

            DateTime iterationFromDate = fromDate;
            List<clsValueDate> allDKValues = [];

            while (iterationFromDate < toDate)
            {
                if (token.IsCancellationRequested) return allDKValues;

                DateTime iterationToDate = iterationFromDate + iterationTime;
                if (iterationToDate > toDate) iterationToDate = toDate;

                var partDKValues = websocketSender.RequestDiagramDataAndWaitForResult(sName, iterationFromDate, iterationToDate, token);

                // A null answer for one slice is skipped and the other slices are still collected.
                if (partDKValues != null)
                    allDKValues.AddRange(partDKValues);

                iterationFromDate = iterationToDate;

                // Progress is the share of the total window covered so far, truncated to an
                // integer percent.
                int progress = (int)((iterationFromDate - fromDate).TotalMilliseconds / totalTime.TotalMilliseconds * 100);
                messenger.Send(new BusyProgressMessage(progress, $"{sName} {progress}%"));
            }

            return allDKValues;
        }

        /// <summary>
        /// Returns the maximum estimated available values for each consumer depending on its configuration and the targeted timeframe
        /// </summary>
        private static double GetMaximumEstimatedValues(clsDataKonfig dataKonfig, TimeSpan timeSpan)
        {
            double returnValue;
            // Each case divides the timespan by the period's length, which gives roughly one value
            // per period; periods not listed give 0, which never triggers splitting.
            switch (dataKonfig.timePeriod)
            {
                case DataKonfigTimeperiod.Seconds30:
                    returnValue = timeSpan.TotalMinutes * 2;
                    break;

                case DataKonfigTimeperiod.Minutes15:
                    returnValue = timeSpan.TotalHours * 4;
                    break;

                case DataKonfigTimeperiod.Hour:
                    returnValue = timeSpan.TotalHours;
                    break;

                case DataKonfigTimeperiod.Day:
                    returnValue = timeSpan.TotalDays;
                    break;

                case DataKonfigTimeperiod.Month:
                    returnValue = timeSpan.TotalDays / 30;
                    break;

                case DataKonfigTimeperiod.Year:
                    returnValue = timeSpan.TotalDays / 365;
                    break;

                case DataKonfigTimeperiod.Minute:
                    returnValue = timeSpan.TotalMinutes;
                    break;

                case DataKonfigTimeperiod.Second:
                    returnValue = timeSpan.TotalSeconds;
                    break;

                case DataKonfigTimeperiod.Minutes5:
                    returnValue = timeSpan.TotalMinutes / 5;
                    break;

                default:
                    returnValue = 0;
                    break;
            }
            return returnValue;
        }

        /// <summary>
        /// Returns an empty array for a null or empty list and otherwise keeps the list order.
        /// </summary>
        public static DateTime[] GetDateTimeArray(List<clsValueDate> valueDates)
        {
            if (valueDates.IsNullOrEmpty())
                return Array.Empty<DateTime>();

            return valueDates.Select(x => x.Datum).ToArray();
        }

        /// <summary>
        /// The first entry's DataType decides which value field is read for every entry, and
        /// integer and bool values are cast to double. Types not listed fall back to the numeric
        /// field.
        /// </summary>
        public static double[] GetValueArray(List<clsValueDate> valueDates)
        {
            if (valueDates.IsNullOrEmpty())
                return Array.Empty<double>();

            return valueDates[0].DataType switch
            {
                clsDataKonfig.DataKonfigTyp._Numeric => valueDates.Select(x => x.WertNumeric).ToArray(),
                clsDataKonfig.DataKonfigTyp._Integer => valueDates.Select(x => (double)x.WertInt).ToArray(),
                clsDataKonfig.DataKonfigTyp._Bool => valueDates.Select(x => (double)x.WertBool).ToArray(),
                _ => valueDates.Select(x => x.WertNumeric).ToArray(),
            };
        }

        /// <summary>
        /// Converts to OLE Automation dates, the double format that the x arrays and Data segments
        /// are compared in.
        /// </summary>
        public static double[] ConvertDateTimeToDouble(DateTime[] dateTimes)
        {
            if (dateTimes.IsNullOrEmpty()) return Array.Empty<double>();

            return dateTimes.Select(x => x.ToOADate()).ToArray();
        }

        /// <summary>
        /// An empty or null input gives 0, which is indistinguishable from a real average of 0.
        /// </summary>
        public static double GetAverage(double[] values)
        {
            if (values.IsNullOrEmpty()) return 0;

            return values.Average();
        }

        /// <summary>
        /// As with GetValueArray, the first entry's DataType picks the field; unlisted types give 0
        /// instead of reading the numeric field.
        /// </summary>
        public static double GetAverage(List<clsValueDate> valueDates)
        {
            if (valueDates.IsNullOrEmpty()) return 0;

            return valueDates[0].DataType switch
            {
                clsDataKonfig.DataKonfigTyp._Numeric => valueDates.Average(x => x.WertNumeric),
                clsDataKonfig.DataKonfigTyp._Integer => valueDates.Average(x => x.WertInt),
                clsDataKonfig.DataKonfigTyp._Bool => valueDates.Average(x => x.WertBool),
                _ => 0,
            };
        }

        /// <summary>
        /// Returns 0 for null or empty input rather than throwing.
        /// </summary>
        public static double GetMin(double[] values)
        {
            if (values.IsNullOrEmpty()) return 0;

            return values.Min();
        }

        /// <summary>
        /// The field is chosen from the first entry's DataType; unlisted types give 0.
        /// </summary>
        public static double GetMin(List<clsValueDate> valueDates)
        {
            if (valueDates.IsNullOrEmpty()) return 0;

            return valueDates[0].DataType switch
            {
                clsDataKonfig.DataKonfigTyp._Numeric => valueDates.Min(x => x.WertNumeric),
                clsDataKonfig.DataKonfigTyp._Integer => valueDates.Min(x => x.WertInt),
                clsDataKonfig.DataKonfigTyp._Bool => valueDates.Min(x => x.WertBool),
                _ => 0,
            };
        }

        /// <summary>
        /// Returns 0 for null or empty input rather than throwing.
        /// </summary>
        public static double GetMax(double[] values)
        {
            if (values.IsNullOrEmpty()) return 0;

            return values.Max();
        }

        /// <summary>
        /// The field is chosen from the first entry's DataType; unlisted types give 0.
        /// </summary>
        public static double GetMax(List<clsValueDate> valueDates)
        {
            if (valueDates.IsNullOrEmpty()) return 0;

            return valueDates[0].DataType switch
            {
                clsDataKonfig.DataKonfigTyp._Numeric => valueDates.Max(x => x.WertNumeric),
                clsDataKonfig.DataKonfigTyp._Integer => valueDates.Max(x => x.WertInt),
                clsDataKonfig.DataKonfigTyp._Bool => valueDates.Max(x => x.WertBool),
                _ => 0,
            };
        }

        /// <summary>
        /// Binary search over an ascending array. A value matching an element by IsZero returns
        /// that index; otherwise the index of the largest smaller element is returned negated, and
        /// -1 when every element is larger. Example: [1,3,5,7] with 6 moves through indexes 1, 2
        /// and 3 and returns -2; with 0 it returns -1. A closest lower element at index 0 also
        /// returns 0, the same as an exact match there.
        /// </summary>
        public static int FindIndexOfClosestLowerValue(double[] array, double value)
        {
            int left = 0;
            int right = array.Length - 1;
            int closestLowerIndex = -1;

            while (left <= right)
            {
                int middle = (left + right) / 2;

                if ((array[middle] - value).IsZero())
                {
                    return middle;
                }

                if (array[middle] < value)
                {
                    closestLowerIndex = middle;
                    left = middle + 1;
                }
                else
                {
                    right = middle - 1;
                }
            }

            // Negating only applies to a found index, so "nothing lower" keeps its own -1.
            return closestLowerIndex >= 0 ? -closestLowerIndex : closestLowerIndex;
        }

        /// <summary>
        /// Writes the elapsed milliseconds tagged with the GUID to the trace output. The watch
        /// restarts from zero unless stopTheWatch is true, so successive calls time consecutive
        /// steps.
        /// </summary>
        public static void LogStopwatchTime(Guid guid, string text, Stopwatch stopwatch, bool stopTheWatch = false)
        {
            stopwatch.Stop();
            Trace.TraceInformation($"[{guid}]: {text}, took: {stopwatch.ElapsedMilliseconds}ms");

            if (!stopTheWatch) stopwatch.Restart();
        }

        /// <summary>
        /// Builds the name prefix + profileName + "_GlobalConfig" and returns the first
        /// string-typed DK with exactly that sName. If none matches, FirstOrDefault yields a
        /// default pair whose Value is null.
        /// </summary>
        public static clsDataKonfig? GetConfigDKFromCache(clsCacheBase cache, string profileName, string startSearchString = "xVV_")
        {
            var sName = startSearchString + profileName + "_GlobalConfig";
            return cache.NewDKCacheDictionary.FirstOrDefault(x => x.Value.valuetyp == clsDataKonfig.DataKonfigTyp._String && x.Value.sName == sName).Value;
        }

        /// <summary>
        /// Same lookup as GetConfigDKFromCache, with the name prefix + "Dashboard_" +
        /// dashboardIdentifier.
        /// </summary>
        public static clsDataKonfig? GetDashboardConfigDKFromCache(clsCacheBase cache, string dashboardIdentifier, string startSearchString = "xVV_")
        {
            var sName = startSearchString + "Dashboard_" + dashboardIdentifier;
            return cache.NewDKCacheDictionary.FirstOrDefault(x => x.Value.valuetyp == clsDataKonfig.DataKonfigTyp._String && x.Value.sName == sName).Value;
        }

        [GeneratedRegex("[^0-9]+")]
        private static partial Regex IntegerOnly();

        /// <summary>
        /// True when the text has no character outside 0–9, because the regex looks for any run of
        /// non-digits.
        /// </summary>
        public static bool IsIntegerOnlyInput(string text)
        {
            return !IntegerOnly().IsMatch(text);
        }

        [GeneratedRegex(@"[^0-9.,-]+")]
        private static partial Regex NumericOnly();

        /// <summary>
        /// Only digits, '.', ',' and '-' are allowed, in any position and count, so this checks the
        /// characters used, not the number's format.
        /// </summary>
        public static bool IsNumericOnlyInput(string text)
        {
            return !NumericOnly().IsMatch(text);
        }




        [GeneratedRegex(@"^[a-zA-Z ]*$")]
        private static partial Regex TextOnly();

        /// <summary>
        /// Allows only ASCII letters and spaces across the whole string, so accented letters and
        /// digits fail.
        /// </summary>
        public static bool IsTextOnlyInput(string text)
        {
            return TextOnly().IsMatch(text);
        }

    }
}
