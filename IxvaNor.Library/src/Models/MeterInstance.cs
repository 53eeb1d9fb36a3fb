/*
 * Describes one meter selection: a base meter narrowed to an optional year, month and day, with an
 * aggregation, a level and a weekday filter. GetTimeDescription builds a localized title from
 * these fields. GetDateInstanceDescription turns a plot x value into an axis label. It reads that
 * value either as an OLE Automation date or as an index from the start of a period, depending on
 * how deeply the selection is set. Fixed words follow AppSettings.Language, while month names and
 * date formats follow the current culture.
 */
using SiMon_Classes;
using SiMon_Common.Extensions;
using IxvaNor.Library.Models.Enums;
using System;
using System.Globalization;

namespace IxvaNor.Library.Models
{
    public class MeterInstance
    {
        public MeterInstance(MeterBasis meterBasis, int? selectedYear, int? selectedMonth, int? selectedDay, Aggregation aggregation, AggregationLevel aggreagationLevel, AggregationWeekdays aggregationWeekdays)
        {
            MeterBasis = meterBasis;
            SelectedYear = selectedYear;
            SelectedMonth = selectedMonth;
            SelectedDay = selectedDay;
            AggregationLevel = aggreagationLevel; 
            AggregationWeekdays = aggregationWeekdays;
            Aggregation = aggregation;
            // This is computed last, after every field it reads has been assigned. Later setter
            // changes leave this text stale.
            SelectionDescription = GetTimeDescription();

        }

        public string SelectionDescription { get; set; }

        public MeterBasis MeterBasis { get; }
        public AggregationLevel AggregationLevel { get; set; }
        public AggregationWeekdays AggregationWeekdays { get; set; }
        public int? SelectedYear { get; set; }
        public int? SelectedMonth { get; set; }
        public int? SelectedDay { get; set; }
        public Aggregation Aggregation { get; set; }


        public  string GetTimeDescription()
        {
            var isEnglish = AppSettings.Language == AppLanguage.English;
            var aggLevelString = GetAggregationLevelString(AggregationLevel, isEnglish);

            // A null month maps to index 12, the thirteenth MonthNames entry, which is empty in
            // Gregorian cultures. Any month above 12 also lands on index 12. Month 3 maps to index
            // 2, which is "March" under an English culture.
            var monthName = DateTimeFormatInfo.CurrentInfo.MonthNames[Math.Min(12, (SelectedMonth - 1) ?? 12)];
            var monthString = monthName == null ? "" : " " + monthName;
            // A median title without a year reads "Daily average of all years"; with only a year
            // set it reads "Daily average 2023".
            if (this.Aggregation == Aggregation.Median)
            {
                var averageString = isEnglish ? "average" : "Durchschnitt";
                var timeString = "";
                if (SelectedYear == null)
                    timeString = isEnglish ? "of all years" : "aller Jahre";
                else
                {
                    if (SelectedMonth == null)
                        timeString = $"{SelectedYear}";
                    else
                    {
                        // With a month set, the weekday filter names the averaged day type. Daily
                        // with AllDays in March 2023 gives "Daily average day in March 2023". A
                        // selected day leaves the time part empty.
                        if(SelectedDay == null)
                            timeString = $"{GetAggregationWeekdaysString(AggregationWeekdays, isEnglish)}{monthString} {SelectedYear}";
                    }
                }
                // German level adjectives such as "Tägliche" take "r" before "Durchschnitt",
                // giving "Täglicher Durchschnitt".
                var adjectiveEnding = isEnglish ? "" : "r";
                return $"{aggLevelString}{adjectiveEnding} {averageString} {timeString}";
            }else
            {
                // Time parts here carry their own leading space. Monthly with only year 2023 gives
                // "Monthly values 2023"; with no year it gives "Monthly values all time".
                var valuesString = isEnglish ? "values" : "Werte";
                string timeString;
                if (SelectedYear == null)
                    timeString = isEnglish ? " all time" : " komplette Zeit";
                else
                {
                    if (SelectedMonth == null)
                        timeString = SelectedYear == null ? "" : " " + SelectedYear.ToString();
                    else
                    {
                        // With a day set, English passes the day through ToOrdinal before the
                        // month; German writes the day number followed by a dot.
                        if (SelectedDay == null)
                            timeString = $"{monthString} {SelectedYear}";
                        else
                            timeString = $"{(isEnglish ? $" {SelectedDay.Value.ToOrdinal()}{monthString} {SelectedYear}" : $"{SelectedDay.Value}.{monthString} {SelectedYear}")}";
                    }
                }

                return aggLevelString + " " + valuesString + timeString;
            }
        }

        public static string GetDateInstanceDescription(double number, MeterInstance meterInstance)
        {
            // This conversion serves the no-year, non-median case, where the x value is a real
            // date. Every other path overwrites it with a date built from the selection.
            var instance = DateTime.FromOADate(number);
            var aggregationLevel = meterInstance.AggregationLevel;
            var info = DateTimeFormatInfo.CurrentInfo;
            var cal = info.Calendar;
            if (meterInstance.SelectedYear == null)
            {
                if (meterInstance.Aggregation == Aggregation.Median)
                {
                    // For a median over all years, the x value is an index counted from 1 January
                    // 2000. Daily 1 is 1 January and Monthly 3 is March; Daily 60 is 29 February,
                    // because 2000 is a leap year. Weekly n labels the week of the date 7·(n−1)
                    // days later. Yearly falls through to the empty default.
                    instance = new DateTime(2000, 01, 01, 0, 0, 0, DateTimeKind.Local);
                    return aggregationLevel switch
                    {
                        AggregationLevel.Hourly => instance.AddHours(number).ToString("HH") + ", " + instance.AddHours(number).ToString("M"),
                        AggregationLevel.Daily => instance.AddDays(number - 1).ToString("M"),
                        AggregationLevel.Weekly => $"{cal.GetWeekOfYear(instance.AddDays(7 * (number - 1)), info.CalendarWeekRule, info.FirstDayOfWeek)}",
                        AggregationLevel.Monthly => instance.AddMonths((int)number - 1).ToString("MMMM"),
                        _ => "",
                    };
                }
                else
                {
                    // Labels come straight from culture formats. Weekly shows the calendar week
                    // with its year in parentheses.
                    return aggregationLevel switch
                    {
                        AggregationLevel.Hourly => instance.ToString("HH") + " (" + instance.ToString("D") + ")",
                        AggregationLevel.Daily => instance.ToString("d"),
                        AggregationLevel.Weekly => $"{cal.GetWeekOfYear(instance, info.CalendarWeekRule, info.FirstDayOfWeek)} ({instance.Year})",
                        AggregationLevel.Monthly => instance.ToString("Y"),
                        AggregationLevel.Yearly => instance.ToString("yyyy"),
                        _ => "",
                    };
                }

            }
            else if (meterInstance.SelectedMonth == null)
            {
                // Banker's rounding snaps the position to a whole index, so 2.5 becomes 2 and 3.5
                // becomes 4. The month and day branches below do not round.
                number = Math.Round(number, MidpointRounding.ToEven);
                var numberString = "";
                switch (aggregationLevel)
                {
                    case AggregationLevel.Hourly:
                        // Hours are counted from midnight on 1 January. Non-median labels append
                        // day and month, whereas median shows only the hour.
                        instance = new DateTime(meterInstance.SelectedYear.Value, 1, 1, 0, 0, 0, 0, DateTimeKind.Local).AddHours(number );
                        var extraString = meterInstance.Aggregation == Aggregation.Median ? "" : " (" + instance.ToString("M") + ")";
                        numberString = instance.ToString("HH") + extraString;
                        break;
                    case AggregationLevel.Daily:
                        instance = new DateTime(meterInstance.SelectedYear.Value, 1, 1, 0, 0, 0, 0, DateTimeKind.Local).AddDays(number - 1);
                        // Median shows only the day of the month; other aggregations show month
                        // and day.
                        numberString = meterInstance.Aggregation == Aggregation.Median ? instance.ToString("dd") : instance.ToString("M");
                        break;
                    case AggregationLevel.Weekly:
                        // Week n is placed 7n−1 days after 1 January, so n = 1 lands on 7 January.
                        // That date is then labelled with the culture's week number.
                        instance = new DateTime(meterInstance.SelectedYear.Value, 1, 1, 0, 0, 0, 0, DateTimeKind.Local).AddDays(number * 7 - 1);
                        numberString =  $"{cal.GetWeekOfYear(instance, info.CalendarWeekRule, info.FirstDayOfWeek)}";
                        break;
                    case AggregationLevel.Monthly:
                        instance = new DateTime(meterInstance.SelectedYear.Value, 1, 1, 0, 0, 0, 0, DateTimeKind.Local).AddMonths((int)number - 1);
                        numberString =  instance.ToString("MMMM");
                        break;
                }
                // Yearly and any unmatched level leave the label empty.
                return numberString;
            }
            else if (meterInstance.SelectedDay == null)
            {
                var numberString = "";
                // Only Hourly and Daily are labelled here, both counted from the 1st of the month.
                // Daily 1 gives "01", and Hourly 25 gives "01 (02)".
                switch (aggregationLevel)
                {
                    case AggregationLevel.Hourly:
                        instance = new DateTime(meterInstance.SelectedYear.Value, meterInstance.SelectedMonth.Value, 1, 0, 0, 0, 0, DateTimeKind.Local).AddHours(number );
                        numberString = instance.ToString("HH") + " (" + instance.ToString("dd") + ")";
                        break;
                    case AggregationLevel.Daily:
                        instance = new DateTime(meterInstance.SelectedYear.Value, meterInstance.SelectedMonth.Value, 1, 0, 0, 0, 0, DateTimeKind.Local).AddDays(number- 1);
                        numberString = instance.ToString("dd");
                        break;
                }
                return numberString;
            }
            else
            {
                // A fully selected day counts hours from its midnight, so x = 13 gives "13".
                instance = new DateTime(meterInstance.SelectedYear.Value, meterInstance.SelectedMonth.Value, meterInstance.SelectedDay.Value, 0, 0, 0, 0, DateTimeKind.Local).AddHours(number);
                return instance.ToString("HH");
            }
        }

        /// <summary>
        /// Returns the noun form of a level, in German when isEnglish is false. Unmatched levels
        /// give an empty string.
        /// </summary>
        public static string GetAggregationDescriptor(AggregationLevel aggregationLevel, bool isEnglish)
        {
            return aggregationLevel switch
            {
                AggregationLevel.Hourly => isEnglish ? "Hour" : "Stunde",
                AggregationLevel.Daily => isEnglish ? "Day" : "Tag",
                AggregationLevel.Weekly => isEnglish ? "Week" : "Woche",
                AggregationLevel.Monthly => isEnglish ? "Month" : "Monat",
                AggregationLevel.Yearly => isEnglish ? "Year" : "Jahr",
                _ => "",
            };
        }

        /// <summary>
        /// Returns the adjective form that opens every GetTimeDescription title. The German forms
        /// end in "e", and the median title appends "r" to them.
        /// </summary>
        private static string GetAggregationLevelString(AggregationLevel aggregationLevel, bool isEnglish)
        {
            return aggregationLevel switch
            {
                AggregationLevel.Hourly => isEnglish ? "Hourly" : "Stündliche",
                AggregationLevel.Daily => isEnglish ? "Daily" : "Tägliche",
                AggregationLevel.Weekly => isEnglish ? "Weekly" : "Wöchentliche",
                AggregationLevel.Monthly => isEnglish ? "Monthly" : "Monatliche",
                AggregationLevel.Yearly => isEnglish ? "Yearly" : "Jährliche",
                _ => "",
            };
        }

        /// <summary>
        /// Each phrase ends in "in" or "im" because GetTimeDescription follows it with the month
        /// name and year.
        /// </summary>
        private static string GetAggregationWeekdaysString(AggregationWeekdays aggregationWeekdays, bool isEnglish)
        {
            return aggregationWeekdays switch
            {
                AggregationWeekdays.AllDays => isEnglish ? "day in" : "Tag im",
                AggregationWeekdays.Weekday => isEnglish ? "weekday in" : "Wochentag im",
                AggregationWeekdays.Saturday => isEnglish ? "saturday in" : "Samstag im",
                AggregationWeekdays.Sunday => isEnglish ? "sunday in" : "Sonntag im",
                _ => "",
            };
        }
    }
}
