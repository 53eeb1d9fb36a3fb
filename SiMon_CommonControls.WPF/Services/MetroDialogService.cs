/*
 * Implements ISimonDialogService with plain WPF windows and the Win32 open-file and open-folder
 * dialogs, and runs every dialog on the application's UI dispatcher. Most requests build a
 * DialogWindow, add one or more input controls, then call Ask with the button captions and map the
 * returned button index to a result. In most of them index 0 (OK) yields the entered value and any
 * other index yields Cancelled. The task-returning methods queue their dialog with InvokeAsync,
 * while the file and folder requests block the caller with Invoke. The list-based requests share
 * Select, which returns the chosen indexes so each caller can map them back to its own items.
 */
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Win32;
using SiMon_Common.Enums;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Models;
using SiMon_Common.ReturnValues;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;

namespace SiMon_CommonControls.WPF.Services;

/// <summary>
/// Dialogs of the WPF applications, shown as small modal windows on the UI thread. A closed or cancelled
/// dialog answers Cancelled.
/// </summary>
public class MetroDialogService : ISimonDialogService
{
    /// <summary>
    /// Only stored here and handed out again by GetMessenger.
    /// </summary>
    private readonly IMessenger _Messenger;

    public MetroDialogService(IMessenger messenger)
    {
        _Messenger = messenger;
    }

    /// <summary>
    /// Plain windows have no animations; the flag is only kept.
    /// </summary>
    public bool ShowAnimations { get; set; } = true;

    /// <summary>
    /// The active window of the application, else its main window.
    /// </summary>
    internal static Window? CurrentOwner => Application.Current?.Windows.OfType<Window>().FirstOrDefault(w => w.IsActive) ?? Application.Current?.MainWindow;

    /// <summary>
    /// Without a WPF Application this falls back to the calling thread's dispatcher, which
    /// Dispatcher.CurrentDispatcher creates for that thread if it has none yet.
    /// </summary>
    private static Dispatcher UIDispatcher => Application.Current?.Dispatcher ?? Dispatcher.CurrentDispatcher;

    /// <summary>
    /// Queues the dialog on the UI dispatcher and exposes its return value as a Task, so callers on
    /// any thread can await it without blocking the UI thread.
    /// </summary>
    private static Task<T> OnUI<T>(Func<T> dialog) => UIDispatcher.InvokeAsync(dialog).Task;

    public IMessenger GetMessenger() => _Messenger;

    /// <summary>
    /// Returns null when there is neither an active window nor a main window; the ! only silences
    /// the nullable warning.
    /// </summary>
    public object GetDialogOwner() => CurrentOwner!;

    public Task<InputDialogResult> SendUserInputRequest(string? message = "", string? title = "", string? suggestion = "") => OnUI(() =>
    {
        var dialog = new DialogWindow(title, message);
        // A null suggestion is shown as an empty box.
        var input = dialog.Add(new TextBox { Text = suggestion ?? "" });
        // Selecting the suggested text lets the user replace it simply by typing.
        input.SelectAll();
        // Only button index 0 (OK) returns the text; every other index becomes Cancelled.
        return dialog.Ask(0, "OK", "Cancel") == 0 ? (InputDialogResult)input.Text : new Cancelled();
    });

    /// <summary>
    /// Unlike most requests this runs synchronously through Invoke, so the caller is blocked until
    /// the dialog closes, also when it calls from a background thread.
    /// </summary>
    public MultipleInputDialogResult SendFilePathRequest(string? fileFilter = "", bool allowMultiSelect = false, string? startupLocation = null) => UIDispatcher.Invoke(() =>
    {
        var dialog = new OpenFileDialog { Filter = fileFilter ?? "", Multiselect = allowMultiSelect, InitialDirectory = startupLocation ?? "" };
        // ShowDialog returns a nullable bool; only true counts as confirmed, so false and null
        // both give Cancelled.
        return dialog.ShowDialog() == true ? (MultipleInputDialogResult)dialog.FileNames.ToList() : new Cancelled();
    });

    public MultipleInputDialogResult SendDirectoryPathRequest(bool allowMultiSelect = false, string? startupLocation = null) => UIDispatcher.Invoke(() =>
    {
        var dialog = new OpenFolderDialog { Multiselect = allowMultiSelect, InitialDirectory = startupLocation ?? "" };
        // FolderNames is a list even when only one folder may be picked, so the result is always a
        // list of paths.
        return dialog.ShowDialog() == true ? (MultipleInputDialogResult)dialog.FolderNames.ToList() : new Cancelled();
    });

    /// <summary>
    /// Single selection with nothing preselected; the pattern [int index] matches only when exactly
    /// one index comes back, so a cancel (null) and an OK with nothing selected both give
    /// Cancelled.
    /// </summary>
    public Task<InputDialogResult> SendSimpleSelectionRequest(List<string> possibleChoices, string? message = "", string? title = "") => OnUI(() =>
        Select(title, message, possibleChoices, _ => false, false) is [int index] ? (InputDialogResult)possibleChoices[index] : new Cancelled());

    /// <summary>
    /// Preselection compares the choice strings, so a string listed twice is preselected at both
    /// positions. A cancel gives Cancelled, while OK with nothing selected gives an empty list.
    /// </summary>
    public Task<MultipleInputDialogResult> SendValueSelectionRequest(List<string> possibleChoices, List<string>? preselectedChoices = null, bool multipleChoicesAllowed = false, string? message = "", string? title = "") => OnUI(() =>
        Select(title, message, possibleChoices, i => preselectedChoices?.Contains(possibleChoices[i]) == true, multipleChoicesAllowed) is List<int> selected
            ? (MultipleInputDialogResult)selected.Select(i => possibleChoices[i]).ToList() : new Cancelled());

    /// <summary>
    /// A cancelled dialog leaves the selection as it was: the preselected choices come back.
    /// </summary>
    public Task<ObservableCollection<GenericDialogSelectable>> SendGenericSelectionRequest(ObservableCollection<GenericDialogSelectable> possibleChoices, ObservableCollection<GenericDialogSelectable>? preselectedChoices = null, bool multipleChoicesAllowed = false, string? message = "", string? title = "") => OnUI(() =>
        Select(title, message, possibleChoices.Select(c => c.DisplayValue).ToList(), i => preselectedChoices?.Contains(possibleChoices[i]) == true, multipleChoicesAllowed) is List<int> selected
            ? new ObservableCollection<GenericDialogSelectable>(selected.Select(i => possibleChoices[i])) : preselectedChoices ?? []);

    /// <summary>
    /// Each choice is shown as "value  (description)", e.g. ("COM1", "Port") shows "COM1  (Port)",
    /// but only Item1 of each selected tuple is returned, in list order.
    /// </summary>
    public Task<MultipleInputTupleDialogResult> SendValueDescriptionTupleSelectionRequest(List<(string, string)> possibleChoices, bool multipleChoicesAllowed = false, string? message = "", string? title = "") => OnUI(() =>
        Select(title, message, possibleChoices.Select(c => $"{c.Item1}  ({c.Item2})").ToList(), _ => false, multipleChoicesAllowed) is List<int> selected
            ? (MultipleInputTupleDialogResult)selected.Select(i => possibleChoices[i].Item1).ToList() : new Cancelled());

    /// <summary>
    /// The colour is entered as text: a name or #AARRGGBB / #RRGGBB. Text that is no colour counts as cancelled.
    /// </summary>
    public Task<ColorDialogResult> SendColorSelectionRequest(DialogColor preselectedColor, string? message = "", string? title = "") => OnUI(() =>
    {
        var dialog = new DialogWindow(title, message);
        // Each channel is written as two hex digits, e.g. A=255, R=0, G=128, B=255 shows
        // "#FF0080FF".
        var input = dialog.Add(new TextBox { Text = $"#{preselectedColor.A:X2}{preselectedColor.R:X2}{preselectedColor.G:X2}{preselectedColor.B:X2}" }, "Colour (#AARRGGBB)");
        if (dialog.Ask(0, "OK", "Cancel") != 0)
            return new Cancelled();
        try
        {
            // The cast unboxes the converter's object result into a Color, whose four channels are
            // copied into a new DialogColor.
            var color = (Color)ColorConverter.ConvertFromString(input.Text);
            return (ColorDialogResult)new DialogColor(color.A, color.R, color.G, color.B);
        }
        catch (FormatException)
        {
            return new Cancelled();
        }
    });

    /// <summary>
    /// Returns false without showing anything when there is no WPF Application; otherwise it waits
    /// until the user dismisses the single OK button.
    /// </summary>
    public async Task<bool> SendNotification(string? title, string? message)
    {
        if (Application.Current == null)
            return false;
        // The answer index is discarded; only the dismissal is awaited.
        await OnUI(() => new DialogWindow(title, message).Ask(0, "OK"));
        return true;
    }

    /// <summary>
    /// Shows the message for three seconds in a small window that takes no focus.
    /// </summary>
    public async Task SendToast(string message)
    {
        // The window is created and shown on the UI thread, and the returned instance is kept so
        // that the same thread can close it later.
        var toast = await OnUI(() =>
        {
            var window = new DialogWindow("", message) { ShowActivated = false, Topmost = true, WindowStyle = WindowStyle.ToolWindow };
            // Show rather than a modal Ask, so the UI thread stays free while the toast is
            // visible.
            window.Show();
            return window;
        });
        // Task.Delay holds no thread, so the UI keeps running while the caller's await lasts the
        // full three seconds.
        await Task.Delay(TimeSpan.FromSeconds(3));
        // The window belongs to the UI thread, so it must also be closed there.
        await UIDispatcher.InvokeAsync(toast.Close);
    }

    /// <summary>
    /// The button in buttonFocus is the default one; closing the window answers defaultAnswer. The
    /// "don't ask me again" box is offered when dontAskMeAgain is set, and its state comes back with the answer.
    /// </summary>
    public Task<YesNoCancelMessageResults> SendYesNoCancelRequest(string title, string message, string messageIdentifier, YesNoCancelDialogButtonFocus buttonFocus = YesNoCancelDialogButtonFocus.Negative, bool dontAskMeAgain = false, YesNoCancelDialogResult defaultAnswer = YesNoCancelDialogResult.Cancel, DialogIconKind iconKind = DialogIconKind.QuestionMark) => OnUI(() =>
    {
        var dialog = new DialogWindow(title, message);
        // The checkbox is always added but collapsed when not offered; its IsChecked is still read
        // below and then stays false because the user can't tick it.
        var dontAsk = dialog.Add(new CheckBox { Content = "Don't ask me again", Visibility = dontAskMeAgain ? Visibility.Visible : Visibility.Collapsed });
        // The answer index is cast straight to YesNoCancelDialogResult, so the enum's values must
        // follow the Yes, No, Cancel caption order; a negative index gives defaultAnswer instead.
        int answer = dialog.Ask((int)buttonFocus, "Yes", "No", "Cancel");
        return new YesNoCancelMessageResults(answer < 0 ? defaultAnswer : (YesNoCancelDialogResult)answer, dontAsk.IsChecked == true);
    });

    public Task<PasswordDialogResult> SendPasswordRequest(string title, string message) => OnUI(() =>
    {
        var dialog = new DialogWindow(title, message);
        var password = dialog.Add(new PasswordBox());
        var remember = dialog.Add(new CheckBox { Content = "Remember password" });
        // The remember flag is only returned alongside the password; storing it is left to the
        // caller.
        return dialog.Ask(0, "OK", "Cancel") == 0 ? (PasswordDialogResult)new PasswordInput(password.Password, remember.IsChecked == true) : new Cancelled();
    });

    /// <summary>
    /// Asks again, with passwordIncorrectMessage, until verificationFunction accepts the input; a
    /// cancelled dialog returns an empty string. showInput shows the typed digits instead of dots.
    /// </summary>
    public Task<string> SendNumpadPasswordRequest(bool showInput, Func<string, bool>? verificationFunction = null, string passwordIncorrectMessage = "Password incorrect") => OnUI(() =>
    {
        // Null in the first round, so the first dialog shows no message; after a rejected password
        // it holds passwordIncorrectMessage.
        string? message = null;
        while (true)
        {
            var dialog = new DialogWindow("", message);
            // showInput picks a TextBox with visible digits or a masking PasswordBox; both are
            // held as Control and told apart when the value is read.
            Control input = dialog.Add<Control>(showInput ? new TextBox() : new PasswordBox(), "Password");
            if (dialog.Ask(0, "OK", "Cancel") != 0)
                return "";
            string password = input is TextBox box ? box.Text : ((PasswordBox)input).Password;
            // Without a verification function the first confirmed input is returned. With one, the
            // loop ends only on acceptance or cancel, so a function that never accepts keeps
            // asking until the user cancels.
            if (verificationFunction == null || verificationFunction(password))
                return password;
            message = passwordIncorrectMessage;
        }
    });

    /// <summary>
    /// The explicit type argument gives the entered tuple and the (null, null) result one common
    /// tuple type.
    /// </summary>
    public Task<(string? Username, string? Password)> SendLoginRequest(string title, string message) => OnUI<(string?, string?)>(() =>
    {
        var dialog = new DialogWindow(title, message);
        var username = dialog.Add(new TextBox(), "User name");
        var password = dialog.Add(new PasswordBox(), "Password");
        // Cancel gives null for both parts, while OK with empty boxes gives two empty strings.
        return dialog.Ask(0, "OK", "Cancel") == 0 ? (username.Text, password.Password) : (null, null);
    });

    /// <summary>
    /// Shows the items in a list; returns the indexes of the selected ones, or null when cancelled.
    /// </summary>
    private static List<int>? Select(string? title, string? message, List<string> items, Func<int, bool> isPreselected, bool multiple)
    {
        var dialog = new DialogWindow(title, message);
        // MaxHeight keeps a long list inside the dialog, where the ListBox scrolls it.
        var list = dialog.Add(new ListBox { SelectionMode = multiple ? SelectionMode.Multiple : SelectionMode.Single, MaxHeight = 400 });
        for (int i = 0; i < items.Count; i++)
            list.Items.Add(new ListBoxItem { Content = items[i], IsSelected = isPreselected(i) });
        if (dialog.Ask(0, "OK", "Cancel") != 0)
            return null;
        // SelectedItems follows the order of clicking, so the indexes are sorted, e.g. picking
        // items 3 then 1 returns [1, 3]; since every row is its own ListBoxItem, IndexOf finds the
        // right row even when two rows show the same text.
        return list.SelectedItems.Cast<object>().Select(list.Items.IndexOf).Order().ToList();
    }
}
