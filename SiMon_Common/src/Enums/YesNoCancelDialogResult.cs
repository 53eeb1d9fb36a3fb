namespace SiMon_Common.Enums;

/// <summary>
/// The answer of a yes-no-cancel dialog.
/// </summary>
public enum YesNoCancelDialogResult
{
    Yes,
    No,
    Cancel
}
