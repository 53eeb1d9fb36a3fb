/*
 * Turns CSV text of timestamp/value rows into two parallel double arrays for a named data set with
 * a unit: X holds OLE Automation dates and Y holds the values. The constructor fills in the
 * metadata and, when content is given, calls the static converter. The converter uses ProcessCsv
 * to split the text into lines, skip comment and malformed rows, detect a timestamp format and
 * parse both columns. The number of skipped rows is then reported through the notification service
 * in the app's language.
 */
using Newtonsoft.Json;
using SiMon_Common.Services.Notifications;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IxvaNor.Library.Models
{
    public class CsvImportData
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string Unit { get; set; }
        public string? SourcePath { get; set; }
        [JsonIgnore]
        public bool IsSaved { get; set; } = false;
        /// <summary>
        /// Newtonsoft does not write the parsed arrays or the saved flag, so a serialized instance
        /// carries only its metadata and source path.
        /// </summary>
        [JsonIgnore]
        public double[] Xs { get; set; } = [];
        [JsonIgnore]
        public double[] Ys { get; set; } = [];

        public CsvImportData(string? csvContent, INotificationManagerService notificationManagerService, string unit = "", string description = "", string name = "", string? sourcePath = "")
        {
            // An empty name falls back to the current time, formatted in the current culture. Two
            // imports made in the same second therefore get the same name, which matters because
            // DataContainer matches sources by name.
            if (string.IsNullOrEmpty(name))
                name = DateTime.Now.ToString();
            Name = name;
            Description = description;
            Unit = unit;
            SourcePath = sourcePath;

            // Null content creates metadata only, and Xs and Ys stay empty arrays.
            if (csvContent is null)
                return;
            (Xs, Ys) = GetDoubleArraysFromCsvContent(csvContent, notificationManagerService);
        }

        public static (double[] Xs, double[] Ys) GetDoubleArraysFromCsvContent(string content, INotificationManagerService notificationManagerService)
        {
            List<(DateTime dateTime, double value)> output = ProcessCsv(content, notificationManagerService);
            List<double> xs = new();
            List<double> ys = new();

            foreach ((DateTime dateTime, double value) in output)
            {
                // ToOADate gives days since 30 December 1899 as a double, so noon on 1 January
                // 1900 becomes 2.5.
                xs.Add(dateTime.ToOADate());
                ys.Add(value);
            }

            return (xs.ToArray(), ys.ToArray());
        }

        private static List<(DateTime dateTime, double value)> ProcessCsv(string? csvContent, INotificationManagerService notificationManagerService)
        {
            string? format = null;
            var lines = new List<(DateTime, double)>();
            // Splitting on both CR and LF with empty entries removed handles either line ending
            // and drops blank lines, so blank lines never count as skipped.
            var csvLines = csvContent.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            var commentCount = 0;
            foreach (var  line in csvLines)
            {
                // Comment lines are counted so they can be left out of the expected row total at
                // the end.
                if(line.StartsWith('#'))
                {
                    commentCount++;
                    continue;
                }

                // With a limit of two parts, only the first comma or semicolon separates timestamp
                // from value. For "01/02/2024 10:00:00;3,5" the value part is "3,5".
                var parts = line.Split([',', ';'], 2, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length != 2)
                    continue; // Überspringen, falls nicht genau zwei Werte vorhanden sind

                // The format is detected from the first data row and reused for later rows while
                // it keeps matching.
                if (format is null)
                    format = TryOutFormatsAndReturn(parts[0]);

                // If no known format matches here, parsing stops and returns an empty list. Rows
                // already parsed are discarded, and no skipped-row notice is sent.
                if (format is null)
                    return [];

                // When the remembered format fails, detection runs again on this row, so the
                // format may change partway through the file. A failure here leaves format null,
                // which makes the next row detect again and end the parse if that also fails.
                if(!DateTime.TryParseExact(parts[0], format, null, System.Globalization.DateTimeStyles.None, out DateTime dt))
                {
                    format = TryOutFormatsAndReturn(parts[0]);
                    if (format is null || !DateTime.TryParseExact(parts[0], format, null, System.Globalization.DateTimeStyles.None, out dt))
                        continue; // Überspringen, falls das Format nicht stimmt
                }

                // Commas become dots and spaces are removed before invariant parsing, so "1 234,5"
                // becomes "1234.5" and parses as 1234.5.
                if (!double.TryParse(parts[1].Replace(',', '.').Replace(" ", ""), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out double value))
                    continue; // Überspringen, falls der Wert keine Zahl ist

                lines.Add((dt, value));
            }

            // The expected count is the number of non-comment lines. For example, 10 lines with 2
            // comments and 7 parsed rows report 1 skipped entry. No notice is sent when the
            // service is null.
            if(lines.Count != csvLines.Length - commentCount && notificationManagerService is not null)
            {
                if (AppSettings.Language == Enums.AppLanguage.Deutsch)
                    notificationManagerService.ShowInformation("", $"{(csvLines.Length - commentCount) - lines.Count} Einträge wurde aufgrund von falscher Formatierung übersprungen", TextNotificationArgs.Headerless);
                else
                    notificationManagerService.ShowInformation("", $"{(csvLines.Length - commentCount) - lines.Count} entries where skipped due to fals formatting", TextNotificationArgs.Headerless);
            }

            return lines;
        }

        private static string? TryOutFormatsAndReturn (string input)
        {
            // Formats are tried in order with the current culture, and the first one that parses
            // the whole input wins. With the current culture, '/' stands for the culture's date
            // separator, so a German culture matches "01.02.2024".
            var format = "dd/MM/yyyy HH:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            // A time-only match has no date, so the parsed value later gets today's date.
            format = "HH:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "dd/MM/yyyy HH:mm";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "dd/MM/yyyy mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "yyyy-MM-dd HH:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "yyyy-MM-dd HH:mm";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "yyyy-MM-dd mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "HH:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "dd/MM/yyyy hh:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "dd/MM/yyyy HH:mm";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "dd/MM/yyyy mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "yyyy-MM-dd HH:mm:ss";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "yyyy-MM-dd HH:mm";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            // The 12-hour patterns rely on the culture's AM/PM designators for tt.
            format = "M/d/yyyy h:mm:ss tt";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            format = "M/d/yyyy h:mm tt";
            if (DateTime.TryParseExact(input, format, null, System.Globalization.DateTimeStyles.None, out _))
                return format;

            // Null tells ProcessCsv that no format fits this timestamp.
            return null;
        }
    }
}
