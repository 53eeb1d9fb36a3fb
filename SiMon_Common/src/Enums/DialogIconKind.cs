namespace SiMon_Common.Enums;

/// <summary>
/// The icon shown in a dialog.
/// </summary>
public enum DialogIconKind
{
    None,
    Information,
    QuestionMark,
    Warning,
    Error
}
