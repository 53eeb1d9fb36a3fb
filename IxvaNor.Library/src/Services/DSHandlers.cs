/*
 * Wraps one input for a diagram: a data configuration, a formula instance, CSV import data, or raw
 * coordinate arrays, with DataType recording which kind it is. Only the array constructor fills
 * Data, adding one entry whose range runs from the earliest to the latest x value read as an OLE
 * Automation date.
 */
using SiMon_Classes;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;

namespace IxvaNor.Library.Services;

public class DataSource
{
	public DataSource(clsDataKonfig dk)
	{
		DataKonfigSource = dk;
		DataType = SourceType.DataKonfig;
	}

	public DataSource(FormulaInstance instance)
	{
		FormulaInstance = instance;
		DataType = SourceType.Formula;
	}

	public DataSource(CsvImportData csvImportData)
	{
		CsvImportData = csvImportData;
		DataType = SourceType.Static;
	}

	public DataSource(double[] xs, double[] ys)
	{

		// An empty xs makes Min and Max throw, because they need at least one element; xs does not
		// have to be sorted, since the range comes from Min and Max.
		List<DateTime> dates = xs.ToList().ConvertAll(x => DateTime.FromOADate(x));


		DateTime from = dates.Min();
		DateTime to = dates.Max();

		Data.Add(new Data(from, to, xs, ys));
		DataType = SourceType.Static;
	}

	// Props
	public List<Data> Data { get; set; } = [];
	public SourceType DataType { get; set; }
	public clsDataKonfig? DataKonfigSource { get; set; }
	public FormulaInstance? FormulaInstance { get; set; }
	public CsvImportData? CsvImportData { get; set; }
}

public class Data(DateTime from, DateTime to, double[] xs, double[] ys)
{
	// Props
	public DateTime From { get; set; } = from;
	public DateTime To { get; set; } = to;
	public double[] Xs { get; set; } = xs;
	public double[] Ys { get; set; } = ys;
}
