/*
 * Serializes diagram and configuration objects to and from JSON with Newtonsoft.Json, and writes
 * numeric series to CSV files. The loaders return an empty collection or null when the input is
 * empty, when deserialization throws (the exception is logged first), or when the result is null,
 * rather than passing the exception on. SaveDataSourceLocally stores an imported series under the
 * common application data folder and writes the path back to the import object. The SaveToCsv
 * overloads export series with semicolon separators and numbers formatted for the culture picked
 * by the application language.
 */
using Newtonsoft.Json;
using SiMon_Classes;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using SiMon_Common.Extensions;
using System.Collections.ObjectModel;
using System.Globalization;


namespace IxvaNor.Library.Services;

public static class FileHandler
{
	public static string SaveToJson(List<DiagramData> data)
	{
		return JsonConvert.SerializeObject(data, Formatting.None);
	}

	public static string SaveToJson(ObservableCollection<ConfigurationContainer> data)
	{
		return JsonConvert.SerializeObject(data, Formatting.None);
	}

	public static string SaveToJson(DiagramData data)
	{
		return JsonConvert.SerializeObject(data, Formatting.None);
	}

	public static List<DiagramData> LoadDiagramDataFromJson(string json)
	{
		if (json.IsNullOrEmpty()) return [];

		clsSimpleLogger Logger = new("FileHandler_ValueViewer");
		try
		{
			JsonSerializerSettings settings = new()
			{
				NullValueHandling = NullValueHandling.Include
			};
			var data = JsonConvert.DeserializeObject<List<DiagramData>>(json, settings);
			if (data is not null)
				return data;
		}
		catch (Exception exc)
		{
			Logger.LogError(exc);
		}
		return [];
	}

	public static ObservableCollection<ConfigurationContainer> LoadConfigurationFromJson(string json)
	{
		if (json.IsNullOrEmpty()) return [];

		clsSimpleLogger Logger = new("FileHandler_ValueViewer");
		try
		{
			// The untyped overload returns object, so the pattern check only hands the result back
			// when it really is that collection type.
			object? obj = JsonConvert.DeserializeObject(json, typeof(ObservableCollection<ConfigurationContainer>));
			if (obj is not null)
			{
				if (obj is ObservableCollection<ConfigurationContainer> data)
				{
					return data;
				}
			}
		}
		catch (Exception exc)
		{
			Logger.LogError(exc);
		}
		return [];
	}

	public static DiagramData? GetDiagramDataFromJson(string json)
	{
		if (json.IsNullOrEmpty()) return null;

		clsSimpleLogger Logger = new("FileHandler_ValueViewer");
		try
		{
			JsonSerializerSettings settings = new()
			{
				NullValueHandling = NullValueHandling.Include
			};
			DiagramData? data = JsonConvert.DeserializeObject<DiagramData>(json, settings);
			if (data is not null)
				return data;
		}
		catch (Exception exc)
		{
			Logger.LogError(exc);
		}
		return null;
	}
	public static void SaveDataSourceLocally(ref CsvImportData csvImportData, string name)
	{
		double[] xs = csvImportData.Xs;
		double[] ys = csvImportData.Ys;
		// The two arrays must be non-empty and of equal length; otherwise nothing is written and
		// csvImportData stays unchanged.
		if (!(xs.Length == ys.Length && !xs.IsNullOrEmpty() && !ys.IsNullOrEmpty())) return;

		// The extension check is case-sensitive, so "data.CSV" becomes "data.CSV.csv".
		if (!name.EndsWith(".csv")) name += ".csv";
		string appData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
		string fullPath = Path.Combine(appData, "ValueViewer", "Data_Sources", name);

		// A name containing folder separators puts the file in a deeper directory, which is
		// created if it is missing.
		string? directory = Path.GetDirectoryName(fullPath);
		if (directory is null) return;
		if (!Directory.Exists(directory))
		{
			Directory.CreateDirectory(directory);
		}

		using StreamWriter writer = new(fullPath);
		// The file starts with two comment lines, the file name and then the column header; each
		// row is then a date and a value, both formatted with the current culture.
		writer.WriteLine("#" + name);
		writer.WriteLine("#DateTime,Value"); // header
		for (int i = 0; i < xs.Length; i++)
		{
			string dateTime = DateTime.FromOADate(xs[i]).ToString();
			writer.WriteLine($"{dateTime},{ys[i]}"); // data rows
		}

		// The path and saved flag are set only after every row has been written.
		csvImportData.SourcePath = fullPath;
		csvImportData.IsSaved = true;
	}

	public static async Task SaveToCsv(List<(string, double)> dateDoubles, string filePath, CancellationToken cancellationToken, string description = "")
	{
		// English selects en-US (1.5), any other language selects de-DE (1,5); the semicolon
		// separator keeps a decimal comma inside a single field.
		CultureInfo culture = AppSettings.Language == AppLanguage.English
			? CultureInfo.GetCultureInfo("en-US")
			: CultureInfo.GetCultureInfo("de-DE");
		using StreamWriter writer = new(filePath);
		// Here the header comes before the optional description line, the reverse of the order
		// used in SaveDataSourceLocally.
		await writer.WriteLineAsync("#Timestamp;Value");
		if (!string.IsNullOrEmpty(description))
			await writer.WriteLineAsync("#" + description);
		foreach ((string, double) item in dateDoubles)
		{
			// Cancellation is checked before each row; the exception it throws leaves a partially
			// written file behind.
			cancellationToken.ThrowIfCancellationRequested();
			await writer.WriteLineAsync(item.Item1 + ";" + item.Item2.ToString(culture));
		}
		await Task.CompletedTask;
	}
	public static async Task SaveToCsv(List<(double, double)> doubleTuples, string filePath, CancellationToken cancellationToken, string description = "")
	{
		CultureInfo culture = AppSettings.Language == AppLanguage.English
			? CultureInfo.GetCultureInfo("en-US")
			: CultureInfo.GetCultureInfo("de-DE");
		using StreamWriter writer = new(filePath);
		await writer.WriteLineAsync("#Timestamp;Value");
		if (!string.IsNullOrEmpty(description))
			await writer.WriteLineAsync("#" + description);
		foreach ((double, double) item in doubleTuples)
		{
			cancellationToken.ThrowIfCancellationRequested();
			// Both columns are formatted as plain numbers, so x values appear as raw numbers
			// rather than dates.
			await writer.WriteLineAsync(item.Item1.ToString(culture) + ";" + item.Item2.ToString(culture));
		}
		await Task.CompletedTask;
	}
}
