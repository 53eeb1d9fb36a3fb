namespace SiMon_Common.Enums;

/// <summary>
/// Whether the data konfig edit window creates a new data konfig or edits the given one.
/// </summary>
public enum DataKonfigEditMode
{
    Create,
    Edit
}
