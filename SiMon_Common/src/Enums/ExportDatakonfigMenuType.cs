namespace SiMon_Common.Enums;

/// <summary>
/// The export menus that can be switched between.
/// </summary>
public enum ExportDatakonfigMenuType
{
    FullExport,
    DataKonfigExport
}
