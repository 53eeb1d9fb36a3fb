/*
 * Wraps one of three data sources: a clsDataKonfig, a CSV import or a FormulaInstance. A
 * SourceType tag decides which field GetName, GetDataSource and AmIThisSource read. Each typed
 * constructor sets the tag, stores the source and copies its name. DateValuePair pairs a value
 * with a timestamp and converts from an OLE date when given a double.
 */
using SiMon_Classes;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using System;

namespace IxvaNor.Library.Models
{
    public class DataContainer
    {
        /// <summary>
        /// The parameterless constructor keeps the DataKonfig tag with a null DK, so GetName and
        /// GetDataSource return null until DK is set.
        /// </summary>
        public SourceType SourceType { get; set; } = SourceType.DataKonfig;
        public clsDataKonfig? DK { get; set; } = null;
        public CsvImportData? CSVData { get; set; } = null;
        public FormulaInstance? Formula { get; set; } = null;
        public string Unit { get; set; } = "";
        public string Name { get; set; } = "";

        public DataContainer() { }

        public DataContainer(clsDataKonfig dk)
        {
            SourceType = SourceType.DataKonfig;
            DK = dk;
            Unit = dk.Einheit;
            // Name is copied once here and does not follow later changes to the source's name.
            Name = GetName() ?? "";
        }
        public DataContainer(CsvImportData csv)
        {
            SourceType = SourceType.Static;
            CSVData = csv;
            Unit = csv.Unit;
            Name = GetName() ?? "";
        }
        public DataContainer(FormulaInstance formula)
        {
            SourceType = SourceType.Formula;
            Formula = formula;
            // Formula sources get no unit, so Unit stays empty.
            Name = GetName() ?? "";
        }

        public string? GetName()
        {
            return SourceType switch
            {
                SourceType.DataKonfig => DK?.sName,
                SourceType.Static => CSVData?.Name,
                SourceType.Formula => Formula?.Name,
                _ => null,
            };
        }

        public object? GetDataSource()
        {
            return SourceType switch
            {
                SourceType.DataKonfig => DK,
                SourceType.Static => CSVData,
                SourceType.Formula => Formula,
                _ => null,
            };
        }

        /// <summary>
        /// Matching compares only the tag and the name, so two sources of the same kind with equal
        /// names count as the same one.
        /// </summary>
        public bool AmIThisSource(clsDataKonfig dk) => SourceType == SourceType.DataKonfig && dk.sName == DK?.sName;
        public bool AmIThisSource(FormulaInstance formula) => SourceType == SourceType.Formula && formula.Name == Formula?.Name;
        public bool AmIThisSource(CsvImportData csv) => SourceType == SourceType.Static && csv.Name == CSVData?.Name;
    }

    public class DateValuePair
    {
        public DateValuePair(double value, DateTime date)
        {
            Value = value;
            Date = date;
        }
        public DateValuePair(double value, double date)
        {
            Value = value;
            // FromOADate reverses the ToOADate conversion used for CSV X values, so 2.5 gives noon
            // on 1 January 1900.
            Date = DateTime.FromOADate(date);
        }

        public double Value { get; set; }
        public DateTime Date { get; set; }
    }
}
