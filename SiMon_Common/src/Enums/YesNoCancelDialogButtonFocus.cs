namespace SiMon_Common.Enums;

/// <summary>
/// The button of a yes-no-cancel dialog that has the focus when it opens.
/// </summary>
public enum YesNoCancelDialogButtonFocus
{
    Affirmative,
    Negative,
    Cancel
}
