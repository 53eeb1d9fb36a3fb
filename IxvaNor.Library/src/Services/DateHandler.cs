/*
 * Converts between date strings and DiagramDateWrapper values, and resolves wrappers to concrete
 * times. A string is either an absolute date that parses in the current culture, or a relative
 * anchor name optionally followed by "|value|unit", such as "Today|-1|Days". GenerateDateString
 * writes that format, GetDateFromString reads it back with a fallback default, and CalculateDate
 * takes the anchor at the current time and then shifts it by the offset. The static pairs hold
 * ready-made from/to strings for common ranges.
 */
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using System.Globalization;

namespace IxvaNor.Library.Services;

public static class DateHandler
{
	/// <summary>
	/// Each pair is (from, to) in the relative format; for example, YesterdayDateString runs from
	/// midnight one day back to today's midnight.
	/// </summary>
	public static readonly (string, string) TodayDateString = new("Today", "Now");
	public static readonly (string, string) YesterdayDateString = new("Today|-1|Days", "Today");
	public static readonly (string, string) SevenDaysDateString = new("Now|-7|Days", "Now");
	public static readonly (string, string) LastWeekDateString = new("ThisWeek|-1|Weeks", "ThisWeek");
	public static readonly (string, string) ThisMonthDateString = new("ThisMonth", "Now");
	public static readonly (string, string) LastMonthDateString = new("ThisMonth|-1|Months", "ThisMonth");
	public static readonly (string, string) LastYearDateString = new("ThisYear|-1|Years", "ThisYear");
	public static readonly (string, string) ThisYearDateString = new("ThisYear", "Now");

	public static string GenerateDateString(bool useAbsolute, RelativeDates? relativeDate, RelativeDateOffset? relativeDateOffset, DateTime? absoluteDateTime)
	{
		string valueString = string.Empty;
		if (useAbsolute)
		{
			// An absolute date is written with the current culture, which matches the culture
			// GetDateFromString parses with; a null date gives an empty string.
			valueString += absoluteDateTime.ToString();
			return valueString;
		}

		valueString += relativeDate.ToString();
		if (relativeDateOffset is null) return valueString;

		valueString += $"|{relativeDateOffset.Value}|{relativeDateOffset.OffsetType}";
		return valueString;
	}

	public static DiagramDateWrapper GetFromDateFromString(string value) => GetDateFromString(value, DiagramDateWrapper.DefaultFrom);

	public static DiagramDateWrapper GetToDateFromString(string value) => GetDateFromString(value, DiagramDateWrapper.DefaultTo);

	public static DiagramDateWrapper GetDateFromString(string value, DiagramDateWrapper defaultReturn)
	{
		bool useAbsolute = true;
		// The absolute form wins: any string that parses as a date is never read as a relative
		// anchor.
		if (!DateTime.TryParse(value, CultureInfo.CurrentCulture, out DateTime absoluteDate))
		{
			useAbsolute = false;
		}

		if (useAbsolute) return new DiagramDateWrapper(absoluteDate, null, null, useAbsolute);


		string[] splits = value.Split('|');

		// Anchor names are matched case-insensitively; an unknown name returns the caller's
		// default.
		if (!Enum.TryParse(splits[0], true, out RelativeDates relativeDate)) return defaultReturn;

		if (splits.Length == 1)
			return new DiagramDateWrapper(null, null, relativeDate, useAbsolute);
		// Only one segment or three segments are valid, so "Today|-1" falls back to the default;
		// int.Parse on the middle segment throws if it is not an integer.
		if (splits.Length == 3)
		{
			if (!Enum.TryParse(splits[2], true, out RelativeDateOffsets offsetType)) return defaultReturn;
			return new DiagramDateWrapper(null, new RelativeDateOffset(offsetType, int.Parse(splits[1])), relativeDate, useAbsolute);
		}
		return defaultReturn;
	}
	/// <summary>
	/// An absolute wrapper gives its own date; a relative one is resolved against the current time.
	/// </summary>
	public static DateTime CalculateDate(DiagramDateWrapper dateWrapper) => dateWrapper.IsAbsolute ? dateWrapper.AbsoluteDateTime ?? DateTime.Now : CalculateDateRelative(dateWrapper);

	private static DateTime CalculateDateRelative(DiagramDateWrapper dateWrapper)
	{
		DateTime now = DateTime.Now;
		switch (dateWrapper.RelativeDate)
		{
			case RelativeDates.Now: return ApplyOffset(now, dateWrapper.RelativeDateOffset);
			case RelativeDates.ThisHour: return ApplyOffset(new DateTime(now.Year, now.Month, now.Day, now.Hour, 0, 0), dateWrapper.RelativeDateOffset);
			case RelativeDates.Today: return ApplyOffset(new DateTime(now.Year, now.Month, now.Day, 0, 0, 0), dateWrapper.RelativeDateOffset);
			case RelativeDates.ThisWeek:
				// Weeks start on Monday: (DayOfWeek + 6) % 7 counts the days since Monday, so
				// Sunday (0) gives 6 and Wednesday (3) gives 2.
				DateTime dateThisWeek = DateTime.Today.AddDays(-(((int)DateTime.Today.DayOfWeek + 6) % 7));
				DateTime firstDayOfWeek = new(dateThisWeek.Year, dateThisWeek.Month, dateThisWeek.Day, 0, 0, 0);
				return ApplyOffset(firstDayOfWeek, dateWrapper.RelativeDateOffset);
			case RelativeDates.ThisMonth: return ApplyOffset(new DateTime(now.Year, now.Month, 1, 0, 0, 0), dateWrapper.RelativeDateOffset);
			case RelativeDates.ThisYear: return ApplyOffset(new DateTime(now.Year, 1, 1, 0, 0, 0), dateWrapper.RelativeDateOffset);
		}

		// A null or unmatched anchor gives the current time with no offset applied.
		return now;
	}

	private static DateTime ApplyOffset(DateTime date, RelativeDateOffset? offset)
	{
		if (offset is null) return date;
		// Weeks are added as seven days each; AddMonths and AddYears clamp the day to the month's
		// end, so January 31 plus one month lands on the last day of February.
		return offset.OffsetType switch
		{
			RelativeDateOffsets.Minutes => date.AddMinutes(offset.Value),
			RelativeDateOffsets.Hours => date.AddHours(offset.Value),
			RelativeDateOffsets.Days => date.AddDays(offset.Value),
			RelativeDateOffsets.Weeks => date.AddDays(offset.Value * 7),
			RelativeDateOffsets.Months => date.AddMonths(offset.Value),
			RelativeDateOffsets.Years => date.AddYears(offset.Value),
			_ => date
		};
	}
}
