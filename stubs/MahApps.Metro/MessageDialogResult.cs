// Stand-in for MahApps.Metro's dialog results (the MahApps.Metro package, not served here); not part of this project.
// MainViewModel imports MahApps.Metro.Controls.Dialogs; this enum is what that namespace holds here.
namespace MahApps.Metro.Controls.Dialogs;

public enum MessageDialogResult
{
    Canceled = -1,
    Negative = 0,
    Affirmative = 1,
}
