/*
 * Event data wrapping one imported CSV data object, set once through the constructor.
 */
using IxvaNor.Library.Models;

using System;

namespace IxvaNor.Library.Events;

public class CsvDataEventArgs : EventArgs
{
    public CsvDataEventArgs(CsvImportData csvData) => CsvData = csvData;

    public CsvImportData CsvData { get; }
}
