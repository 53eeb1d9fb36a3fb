namespace SiMon_Common.Models;

/// <summary>
/// A choice of a generic selection dialog: the text shown and the value it stands for.
/// </summary>
public record GenericDialogSelectable(string DisplayValue, object Value);
