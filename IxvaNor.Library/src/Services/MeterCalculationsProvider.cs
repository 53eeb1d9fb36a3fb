using SiMon_Classes;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IxvaNor.Library.Services {
    public static class MeterCalculationsProvider {

        public static FetchingResult CalculateMedian(FetchingResult fetchingResult, MeterInstance meterInstance) {
            if(fetchingResult == null || !fetchingResult.HasData) {
                return new FetchingResult(Array.Empty<double>(), Array.Empty<double>(), false);
            }

            double[] values = fetchingResult.Values;
            double[] oleDates = fetchingResult.Dates;

            // No year selected. Show average over year.
            switch (meterInstance.AggregationLevel) {
                // Daily level with a year selected averages by day of month. Hourly level narrows
                // further: with a month selected, it averages by hour of day for the chosen
                // weekdays.
                case AggregationLevel.Daily: {
                    if(meterInstance.SelectedYear == null) {
                        return CreateAverageYear(values, oleDates, meterInstance.AggregationLevel);
                    }
                    else {
                        return CreateAverageMonth(values, oleDates, meterInstance.AggregationLevel);
                    }
                }
                case AggregationLevel.Hourly: {
                    if(meterInstance.SelectedYear == null) {
                        return CreateAverageYear(values, oleDates, meterInstance.AggregationLevel);
                    }
                    else if(meterInstance.SelectedMonth == null) {
                        return CreateAverageMonth(values, oleDates, meterInstance.AggregationLevel);
                    }
                    else {
                        return CreateAverageDay(values, oleDates, meterInstance.AggregationWeekdays);
                    }
                }
                // Any other level averages over the year. Yearly level throws inside
                // CreateAverageYear.
                default: {
                    return CreateAverageYear(values, oleDates, meterInstance.AggregationLevel);
                };
            }
        }

        /// <summary>
        /// Takes all entries that exist to create an average X-time based <see cref="FetchingResult"/>.
        /// </summary>
        /// <param name="values"></param>
        /// <param name="oleDates"></param>
        /// <returns></returns>
        public static FetchingResult CreateAverageYear(double[] values, double[] oleDates, AggregationLevel aggregationLevel) {
            // X- map oleDates to DateTime array
            DateTime[] datesTime = oleDates.Select(DateTime.FromOADate).ToArray();

            // X- zip values and datesTime together into tuples
            var zipped = values.Zip(datesTime, (val, time) => new { Value = val, Time = time });

            // X- dictionary: weekNumber/month/hour/day of year -> list of values
            var valuesBySlot = new Dictionary<int, List<double>>();

            foreach (var item in zipped) {
                int slotKey = item.Time switch {
                    DateTime date when aggregationLevel == AggregationLevel.Monthly => date.Month,
                    DateTime date when aggregationLevel == AggregationLevel.Weekly => System.Globalization.ISOWeek.GetWeekOfYear(date),
                    DateTime date when aggregationLevel == AggregationLevel.Daily => date.DayOfYear,
                    DateTime date when aggregationLevel == AggregationLevel.Hourly => ((date.DayOfYear - 1) * 24) + date.Hour + 1, // X- Keys start at 1, like the other levels.
                    DateTime date => throw new NotImplementedException(),
                };

                if (!valuesBySlot.ContainsKey(slotKey))
                    valuesBySlot[slotKey] = new List<double>();

                valuesBySlot[slotKey].Add(item.Value);
            }

            // The upper bounds cover a leap year: 366 days and 366 * 24 = 8784 hours. ISO week
            // numbers go up to 53. Keys run from 1 to maxN and are stored at index key - 1.
            int maxN = aggregationLevel switch {
                AggregationLevel.Monthly => 12,
                AggregationLevel.Weekly => 53,
                AggregationLevel.Daily => 366,
                AggregationLevel.Hourly => 8784,
                _ => throw new NotImplementedException(),
            };
            // Yearly level throws NotImplementedException in the switch above. The default branch
            // of CalculateMedian still sends it here.
            double[] averages = new double[maxN];

            // X- calculate averages for all number available
            for (int i = 1; i <= maxN; i++) {
                if (valuesBySlot.TryGetValue(i, out var valuesInN)) {
                    averages[i - 1] = valuesInN.Average();
                }
                else {
                    // Slots without data are averaged as 0, which a chart cannot tell apart from a
                    // real zero.
                    averages[i - 1] = 0; // X- No values for this time; fill with 0, or choose NaN.
                }
            }

            // The result carries no dates. The index in the averages array alone stands for the
            // time slot.
            return new FetchingResult(averages, Array.Empty<double>(), true);
        }

        /// <summary>
        /// Takes all entries that exist to create an average X-time based <see cref="FetchingResult"/>.
        /// </summary>
        /// <param name="values"></param>
        /// <param name="oleDates"></param>
        /// <returns></returns>
        public static FetchingResult CreateAverageMonth(double[] values, double[] oleDates, AggregationLevel aggregationLevel) {
            // X- map oleDates to DateTime array
            DateTime[] datesTime = oleDates.Select(DateTime.FromOADate).ToArray();

            // X- zip values and datesTime together into tuples
            var zipped = values.Zip(datesTime, (val, time) => new { Value = val, Time = time });

            // X- dictionary: day of month -> list of values
            var valuesBySlot = new Dictionary<int, List<double>>();

            // Only Daily and Hourly are accepted. Daily keys are days of month 1 to 31, stored at
            // index day - 1. Hourly keys are hours 0 to 23, stored at the same index.
            int maxN = aggregationLevel switch {
                AggregationLevel.Daily => 31,
                AggregationLevel.Hourly => 24,
                _ => throw new ArgumentException("Only AggregationLevel.Daily or AggregationLevel.Hourly are allowed.")
            };

            foreach (var item in zipped) {
                var slotKey = aggregationLevel switch {
                    AggregationLevel.Daily => item.Time.Day,
                    AggregationLevel.Hourly => item.Time.Hour,
                    _ => throw new NotImplementedException()
                };

                if (!valuesBySlot.ContainsKey(slotKey))
                    valuesBySlot[slotKey] = new List<double>();

                valuesBySlot[slotKey].Add(item.Value);
            }

            // X- Initialize the averages array
            double[] averages = new double[maxN];

            // X- calculate averages for all x-values available
            for (int i = 0; i < maxN; i++) {
                // Daily keys start at 1 and hourly keys start at 0, so only the daily case is
                // shifted.
                var comparisonValue = aggregationLevel == AggregationLevel.Daily ? i + 1 : i;
                if (valuesBySlot.TryGetValue(comparisonValue, out var valuesInMonth)) {
                    averages[i] = valuesInMonth.Average();
                }
                else {
                    averages[i] = 0; // X- No values for this day; fill with 0, or choose NaN.
                }
            }

            return new FetchingResult(averages, Array.Empty<double>(), true);
        }

        /// <summary>
        /// Takes all entries that exist to create an average X-time based <see cref="FetchingResult"/>.
        /// </summary>
        /// <param name="values"></param>
        /// <param name="oleDates"></param>
        /// <returns></returns>
        public static FetchingResult CreateAverageDay(double[] values, double[] oleDates, AggregationWeekdays aggregationWeekdays) {
            // X- map oleDates to DateTime array
            DateTime[] datesTime = oleDates.Select(DateTime.FromOADate).ToArray();

            // X- zip values and datesTime together into tuples
            var zipped = values.Zip(datesTime, (val, time) => new { Value = val, Time = time });

            // X- dictionary: hour of day -> list of values
            var dayHourlyData = new Dictionary<int, List<double>>();

            foreach (var item in zipped) {
                // Readings on excluded weekdays are skipped entirely. They do not count as zeros
                // in the average.
                if (!DayOfTheWeekMatchesAggregation(aggregationWeekdays, item.Time.DayOfWeek)) {
                    continue;
                }

                int hour = item.Time.Hour;

                if (!dayHourlyData.ContainsKey(hour))
                    dayHourlyData[hour] = new List<double>();

                dayHourlyData[hour].Add(item.Value);
            }

            // X- Initialize the averages array
            double[] averages = new double[24];

            // X- calculate averages for all hours (0-23)
            for (int hour = 0; hour < 24; hour++) {
                if (dayHourlyData.TryGetValue(hour, out var valuesInHour)) {
                    averages[hour] = valuesInHour.Average();
                }
                else {
                    averages[hour] = 0; // X- No values for this hour; fill with 0, or choose NaN.
                }
            }

            return new FetchingResult(averages, Array.Empty<double>(), true);
        }

        private static bool DayOfTheWeekMatchesAggregation(AggregationWeekdays aggregationWeekdays, DayOfWeek dayOfWeek) {
            // Weekday means Monday to Friday. An unknown enum value matches no day at all, which
            // leaves all 24 hours at 0.
            return aggregationWeekdays switch {
                AggregationWeekdays.AllDays => true,
                AggregationWeekdays.Weekday => dayOfWeek switch {
                    DayOfWeek.Sunday => false,
                    DayOfWeek.Saturday => false,
                    _ => true
                },
                AggregationWeekdays.Saturday => dayOfWeek == DayOfWeek.Saturday,
                AggregationWeekdays.Sunday => dayOfWeek == DayOfWeek.Sunday,
                _ => false
            };
        }

        public static clsDataKonfig? GetDataKonfigForAggregationLevel(clsDataKonfig? baseDK, AggregationLevel aggregationLevel, bool usePreCalculatedDKs, clsCacheBase cache) {
            // With pre-calculated sets turned off, the base configuration is returned unchanged,
            // even if it is null.
            if (!usePreCalculatedDKs) {
                return baseDK;
            }

            // Candidates are tried from the coarsest matching pre-aggregation down to hourly, and
            // the base name comes last. The first name found in the cache wins.
            var sNames = GetSNamesForAggregationLevel(baseDK?.sName, aggregationLevel);
            if (sNames == null) {
                return null;
            }

            foreach (var sname in sNames) {
                bool result = cache.NewDKCacheDictionary.TryGetValue(sname, out clsDataKonfig? dKnonLive);
                if (result) {
                    return dKnonLive;
                }
            }

            return null;
        }

        public static FetchingResult CalculateMeterValues(FetchingResult fetchingResult, MeterInstance meterInstance, DateTime from, DateTime to, bool interpolateData = true) {
            if (fetchingResult == null || !fetchingResult.HasData || fetchingResult.Values.Length == 0) {
                return new FetchingResult(Array.Empty<double>(), Array.Empty<double>(), false);
            }

            double[] dates = fetchingResult.Dates;
            double[] values = fetchingResult.Values;

            bool roundFirstIterationUpToIncludeFullDay = false;
            // When no year is selected, the range starts at the earliest reading rather than at
            // the given from. Rounding is then requested so the first slot aligns to a period
            // boundary.
            if (meterInstance.SelectedYear == null) {
                // Min() assumes that Dates is non-empty whenever Values is non-empty.
                from = DateTime.FromOADate(dates.Min());
                roundFirstIterationUpToIncludeFullDay = true;
            }

            return meterInstance.AggregationLevel switch {
                AggregationLevel.Hourly => GetHourlyValues(dates, values, from, to, roundFirstIterationUpToIncludeFullDay, interpolateData),
                AggregationLevel.Daily => GetDailyValues(dates, values, from, to, roundFirstIterationUpToIncludeFullDay, interpolateData),
                AggregationLevel.Weekly => GetWeeklyValues(dates, values, from, to, roundFirstIterationUpToIncludeFullDay, interpolateData),
                AggregationLevel.Monthly => GetMonthlyValues(dates, values, from, to, roundFirstIterationUpToIncludeFullDay, interpolateData),
                AggregationLevel.Yearly => GetYearlyValues(dates, values, from, to, roundFirstIterationUpToIncludeFullDay, interpolateData),
                _ => new FetchingResult(Array.Empty<double>(), Array.Empty<double>(), false),
            };
        }

        private static FetchingResult GetHourlyValues(double[] dates, double[] values, DateTime from, DateTime to, bool roundFirstIterationUp = false, bool interpolateData = true) {
            List<double> consumptionValues = [];
            List<double> timestampsOleData = [];

            DateTime last = from;
            while (last < to) {

                DateTime nextIncrement;
                if (roundFirstIterationUp) {
                    // The first step is cut at the next full hour, so a start such as 10:25 yields
                    // a slot from 10:25 to 11:00. After that every step is one whole hour from
                    // that boundary.
                    nextIncrement = new DateTime(last.Year, last.Month, last.Day, last.Hour, 0, 0, DateTimeKind.Local).AddHours(1); // X- Round down the last hour to the nearest full hour.
                    roundFirstIterationUp = false;
                }
                else {
                    nextIncrement = last.AddHours(1);
                }

                var lastDouble = last.ToOADate();
                var lastConsumptionEntry = TryGetValue(dates, values, lastDouble, interpolateData);
                var nextConsumptionEntry = TryGetValue(dates, values, nextIncrement.ToOADate(), interpolateData);

                // Consumption is the difference between the two meter readings. This assumes the
                // readings are cumulative counter values. A counter that drops or resets gives a
                // negative value here.
                consumptionValues.Add(nextConsumptionEntry - lastConsumptionEntry);
                // Each slot is stamped with its start time, not its end time.
                timestampsOleData.Add(lastDouble);

                last = nextIncrement;
            }
            return new FetchingResult(consumptionValues.ToArray(), timestampsOleData.ToArray(), true);
        }

        private static FetchingResult GetDailyValues(double[] dates, double[] values, DateTime from, DateTime to, bool roundFirstIterationUp = false, bool interpolateData = true) {
            List<double> consumptionValues = [];
            List<double> timestampsOleData = [];

            DateTime last = from;
            while (last < to) {
                DateTime nextIncrement;
                if (roundFirstIterationUp) {
                    // The first step is cut at the next midnight, so the first day may be partial.
                    // Only this first step is rounded; after it, steps go day by day from that
                    // midnight.
                    nextIncrement = new DateTime(last.Year, last.Month, last.Day, 0, 0, 0, DateTimeKind.Local).AddDays(1);
                    roundFirstIterationUp = false; // X- Set to false since this only need to be done on first iteration.
                }
                else {
                    nextIncrement = last.AddDays(1);
                }

                var lastDouble = last.ToOADate();
                var lastConsumptionEntry = TryGetValue(dates, values, lastDouble, interpolateData);
                var nextConsumptionEntry = TryGetValue(dates, values, nextIncrement.ToOADate(), interpolateData);
               
                consumptionValues.Add(nextConsumptionEntry - lastConsumptionEntry);
                timestampsOleData.Add(lastDouble);

                last = nextIncrement;
            }
            return new FetchingResult(consumptionValues.ToArray(), timestampsOleData.ToArray(), true);
        }

        private static FetchingResult GetWeeklyValues(double[] dates, double[] values, DateTime from, DateTime to, bool roundFirstIterationUp = false, bool interpolateData = true) {
            var consumptionValues = new List<double>();
            var timestampsOleData = new List<double>();

            DateTime last = from;

            while (last < to) {
                DateTime nextIncrement;

                if (roundFirstIterationUp) {
                    // The first step ends at the Monday 00:00 after the start. If the start is
                    // itself on a Monday, this lands one full week later.
                    nextIncrement = last.StartOfWeek(DayOfWeek.Monday).AddDays(7);
                    roundFirstIterationUp = false;
                }
                else {
                    nextIncrement = last.AddDays(7); // X- Approximate to a week.
                }

                var lastDouble = last.ToOADate();
                var lastConsumptionEntry = TryGetValue(dates, values, lastDouble, interpolateData);
                var nextConsumptionEntry = TryGetValue(dates, values, nextIncrement.ToOADate(), interpolateData);

                consumptionValues.Add(nextConsumptionEntry - lastConsumptionEntry);
                timestampsOleData.Add(lastDouble);

                last = nextIncrement;
            }

            return new FetchingResult(consumptionValues.ToArray(), timestampsOleData.ToArray(), true);
        }

        private static FetchingResult GetMonthlyValues(double[] dates, double[] values, DateTime from, DateTime to, bool roundFirstIterationUp = false, bool interpolateData = true) {
            var consumptionValues = new List<double>();
            var timestampsOleData = new List<double>();

            DateTime last = from;

            while (last < to) {
                DateTime nextIncrement;

                if (roundFirstIterationUp) {
                    // Unlike the hourly, daily and weekly cases, this moves the start back to the
                    // first of the month. The first slot then covers the whole month, and the
                    // reading before the earliest data point is taken as the first value.
                    last = new DateTime(last.Year, last.Month, 1, 0, 0, 0, DateTimeKind.Local);
                    nextIncrement = last.AddMonths(1);
                    roundFirstIterationUp = false;
                }
                else {
                    nextIncrement = last.AddMonths(1);
                }

                var lastDouble = last.ToOADate();
                var lastConsumptionEntry = TryGetValue(dates, values, lastDouble, interpolateData);
                var nextConsumptionEntry = TryGetValue(dates, values, nextIncrement.ToOADate(), interpolateData);

                consumptionValues.Add(nextConsumptionEntry - lastConsumptionEntry);
                timestampsOleData.Add(lastDouble);

                last = nextIncrement;
            }

            return new FetchingResult(consumptionValues.ToArray(), timestampsOleData.ToArray(), true);
        }

        private static FetchingResult GetYearlyValues(double[] dates, double[] values, DateTime from, DateTime to, bool roundFirstIterationUp = false, bool interpolateData = true) {
            var consumptionValues = new List<double>();
            var timestampsOleData = new List<double>();

            DateTime last = from;

            while (last < to) {
                DateTime nextIncrement;

                if (roundFirstIterationUp) {
                    // The start moves back to January 1 of its year, so the first yearly slot
                    // covers a whole calendar year.
                    last = new DateTime(last.Year, 1, 1, 0, 0, 0, DateTimeKind.Local);
                    nextIncrement = last.AddYears(1);
                    roundFirstIterationUp = false;
                }
                else {
                    nextIncrement = last.AddYears(1);
                }

                var lastDouble = last.ToOADate();
                var lastConsumptionEntry = TryGetValue(dates, values, lastDouble, interpolateData);
                var nextConsumptionEntry = TryGetValue(dates, values, nextIncrement.ToOADate(), interpolateData);

                consumptionValues.Add(nextConsumptionEntry - lastConsumptionEntry);
                timestampsOleData.Add(lastDouble);

                last = nextIncrement;
            }

            return new FetchingResult(consumptionValues.ToArray(), timestampsOleData.ToArray(), true);
        }

        private static double TryGetValue(double[] dateDoubles, double[] valueDoubles, double targetOADate, bool interpolateValue = true) {
            if (interpolateValue) {
                return InterpolateValue(dateDoubles, valueDoubles, targetOADate);
            }
            else {
                return FillData(dateDoubles, valueDoubles, targetOADate);
            }
        }

        private static double FillData(double[] dateDoubles, double[] valueDoubles, double targetOADate) {
            // The dates and values arrays are paired by index and must have the same length.
            if (dateDoubles.Length != valueDoubles.Length)
                throw new ArgumentException("Date and value arrays must have the same length.");

            // Readings before the first sample clamp to the first value, and readings after the
            // last sample clamp to the last value. A slot that lies fully outside the data range
            // therefore yields 0 consumption. Empty arrays would throw here. CalculateMeterValues
            // checks for an empty Values array only, not for an empty Dates array.
            if (targetOADate <= dateDoubles[0])
                return valueDoubles[0];

            if (targetOADate >= dateDoubles[dateDoubles.Length - 1])
                return valueDoubles[valueDoubles.Length - 1];

            // This is a step fill: it returns the last reading taken at or before the target. It
            // relies on dateDoubles being sorted ascending.
            for (int i = 1; i < dateDoubles.Length; i++) {
                if (dateDoubles[i] > targetOADate) {
                    return valueDoubles[i - 1];
                }
            }

            return valueDoubles[valueDoubles.Length - 1];
        }

        private static double InterpolateValue(double[] dateDoubles, double[] valueDoubles, double targetOADate) {
            if (dateDoubles.Length != valueDoubles.Length)
                throw new ArgumentException("Date and value arrays must have the same length.");

            // X- Handle cases outside the input bounds.
            if (targetOADate <= dateDoubles[0])
                return valueDoubles[0];

            if (targetOADate >= dateDoubles[dateDoubles.Length - 1])
                return valueDoubles[valueDoubles.Length - 1];

            // X- Find the surrounding data points for interpolation.
            for (int i = 1; i < dateDoubles.Length; i++) {
                var j = i - 1;
                if (dateDoubles[j] <= targetOADate && targetOADate <= dateDoubles[i]) {
                    double t0 = dateDoubles[j];
                    double t1 = dateDoubles[i];
                    double v0 = valueDoubles[j];
                    double v1 = valueDoubles[i];

                    // X- Interpolate the value linearly.
                    return v0 + (v1 - v0) * ((targetOADate - t0) / (t1 - t0));
                }
            }

            // X- Default fallback (should not reach here due to bounds checking).
            return valueDoubles[valueDoubles.Length - 1];
        }

        private static DateTime StartOfWeek(this DateTime dt, DayOfWeek startOfWeek) {
            int diff = (7 + (dt.DayOfWeek - startOfWeek)) % 7;
            // Walks back to the given weekday and drops the time part. Example: Wednesday 14:30
            // with Monday as start gives a diff of (7 + (3 - 1)) % 7 = 2, so the result is Monday
            // 00:00. The 7 added before the modulo keeps the diff non-negative when the start
            // weekday comes after dt's weekday, e.g. Sunday (0) with Monday (1) gives 6.
            return dt.AddDays(-1 * diff).Date;
        }

        private static List<string>? GetSNamesForAggregationLevel(string? sName, AggregationLevel aggregationLevel) {
            List<string> suffixes = [];

            if (aggregationLevel == AggregationLevel.Hourly) {
                suffixes.Add("h");
            }
            else if (aggregationLevel == AggregationLevel.Daily) {
                suffixes.AddRange(["d", "h"]);
            }
            else if (aggregationLevel == AggregationLevel.Weekly) {
                suffixes.AddRange(["w", "d", "h"]);
            }
            else if (aggregationLevel == AggregationLevel.Monthly) {
                suffixes.AddRange(["m", "w", "d", "h"]);
            }
            else if (aggregationLevel == AggregationLevel.Yearly) {
                suffixes.AddRange(["y", "m", "w", "d", "h"]);
            }
            else if (aggregationLevel == AggregationLevel.None) {
                return null;
            }

            // A null sName still produces names with an empty middle part. Only the plain fallback
            // entry is left out in that case.
            List<string> sNames = [.. suffixes.Select(x => $"xEDT_{sName}_ems_{x}_meter")];
            if (sName != null) {
                sNames.Add(sName);
            }

            return sNames;
        }

        /// <summary>
        /// Converts user selections of a year, month, and day into a start and end <see cref="DateTime"/> range.
        /// The DateTime range is left-inclusive and right-exclusive, meaning the start is inclusive and the end is exclusive.
        /// Based on the provided combination of year, month, and day, it determines the corresponding date range as follows:
        /// <br/>
        /// - If only the year is provided (other parameters are null), the range will cover the full year: from January 1st of that year (inclusive)
        ///   to January 1st of the next year (exclusive).
        /// - If both year and month are provided (day is null), the range will cover the full month: from the first day of the selected month (inclusive)
        ///   to the first day of the next month (exclusive).
        /// - If year, month, and day are all provided, the range will cover the selected day: from the beginning of the day (00:00) of the selected day (inclusive)
        ///   to the beginning of the next day (exclusive).
        /// </summary>
        /// <param name="selectedYear">The selected year. Can be null.</param>
        /// <param name="selectedMonth">The selected month. Must not be null if <paramref name="selectedDay"/> is provided.</param>
        /// <param name="selectedDay">The selected day. Can be null.</param>
        /// <returns>A tuple containing the start and end <see cref="DateTime"/> values representing the selected range, or null if validation fails.</returns>
        public static (DateTime fromDate, DateTime toDateStopTime)? GetFromToDateFromSelection(int? selectedYear, int? selectedMonth, int? selectedDay) {
            if (!ValidateDayMonthYearValues(selectedYear, selectedMonth, selectedDay)) {
                return null; // X- Return null if the input is invalid.
            }

            DateTime fromDate, toDateStopTime;
            if (selectedYear == null) {
                // X- No year selected: return a range covering all time.
                fromDate = DateTime.FromOADate(1); // X- OADate 1 (December 31, 1899).
                toDateStopTime = new DateTime(DateTime.Now.Year, 1, 1).AddYears(1); // X- Start of the next year.
            }
            else if (selectedMonth == null) {
                // X- Year selected but no month selected: return a range covering the entire year.
                int year = selectedYear.Value;
                fromDate = new DateTime(year, 1, 1);          // X- Start of the year: January 1 (inclusive).
                toDateStopTime = new DateTime(year+1, 1, 1);       // X- Start of the next year: January 1 (exclusive).
            }
            else {
                // X- Both year and month selected.
                int year = selectedYear.Value;
                int month = selectedMonth.Value;

                if (selectedDay == null) {
                    // X- Year and month selected but no day selected: return the entire month.
                    fromDate = new DateTime(year, month, 1); // X- First day of the selected month (inclusive).
                    int nextMonth = month + 1;

                    // X- Handle December to January transition (adjust for year change).
                    if (nextMonth > 12) {
                        nextMonth = 1;
                        year += 1;
                    }
                    toDateStopTime = new DateTime(year, nextMonth, 1); // X- First day of the next month (exclusive).
                }
                else {
                    // X- Year, month, and day all selected: return only the selected day.
                    int day = selectedDay.Value;

                    // X- Set the selected day range: from the start of the day (inclusive) to end of the day (exclusive).
                    fromDate = new DateTime(year, month, day, 0, 0, 0); // X- Start of the selected day (00:00).

                    // X- Calculate the last day of this month.
                    int daysInMonth = DateTime.DaysInMonth(year, month);

                    // X- Calculate the start of the next day.
                    day = day + 1;
                    // Day rollover is done by hand. Example: 31 Dec 2024 gives day 32, which is
                    // over 31, so the end becomes 1 Jan 2025.
                    if (day > daysInMonth) {
                        // X- If the day exceeds the last day of the month, move to the next month.
                        day = 1; // X- Start of the next month.
                        month++;

                        if (month > 12) {
                            // X- Handle December -> January transition.
                            month = 1;
                            year += 1;
                        }
                    }

                    // X- Set toDate to the start of the next day (exclusive).
                    toDateStopTime = new DateTime(year, month, day, 0, 0, 0);
                }
            }

            return (fromDate, toDateStopTime);
        }   

        /// <summary>
        /// Validates the combination of year, month, and day values.
        /// A selected day requires a selected month and year, and a selected month requires a selected year.
        /// A selected year and day must be greater than 0 and a selected month must be between 1 and 12 inclusive.
        /// </summary>
        /// <param name="year">The selected year.</param>
        /// <param name="month">The selected month.</param>
        /// <param name="day">The selected day.</param>
        /// <returns>True if the combination is valid, false otherwise.</returns>
        private static bool ValidateDayMonthYearValues(int? year, int? month, int? day) {
            bool yearIsNotNull = year != null;
            bool monthIsNotNull = month != null;
            bool dayIsNotNull = day != null;

            // The rule is that day needs both month and year, and month needs year. A year alone,
            // or no selection at all, is valid.
            bool isValid = (!dayIsNotNull || (monthIsNotNull && yearIsNotNull)) && (!monthIsNotNull || yearIsNotNull); // X- If day is selected, both month and year should be selected. If month is selected, year should be selected.
            // A year above 9999 passes this check but throws later when the DateTime is built.
            isValid = yearIsNotNull ? isValid && year > 0 : isValid;
            isValid = monthIsNotNull ? isValid && month > 0 && month < 13 : isValid;
            isValid = dayIsNotNull ? isValid && day > 0 : isValid;

            return isValid;
        }

        public static double[] MergeAndSumArrays(double[] a, double[] b, int? maxLength = null) {
            var l = Math.Max(a.Length, b.Length);
            if (maxLength.HasValue) {
                // If maxLength is given, it overrides the longer length and can truncate both
                // arrays. A negative value makes the array allocation throw.
                l = maxLength.Value;
            }

            var result = new double[l];
            for (int i = 0; i < l; i++) {
                // The shorter array is padded with zeros, so [1, 2] plus [5] gives [6, 2].
                double x = i < a.Length ? a[i] : 0.0; // X- Retrieve value from `a` or default to 0.0.
                double y = i < b.Length ? b[i] : 0.0; // X- Retrieve value from `b` or default to 0.0.
                result[i] = x + y; // X-  Sum the values.
            }

            return result;
        }
    }
}
