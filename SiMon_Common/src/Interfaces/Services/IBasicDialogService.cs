using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common.Enums;
using SiMon_Common.Messages.Async;
using SiMon_Common.Models;
using SiMon_Common.ReturnValues;
using SiMon_Common.Services;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Dialog requests from view models; most calls are async and complete once the user answers.
/// </summary>
public interface IBasicDialogService
{
    /// <summary>
    /// Returns the messenger used to send important, event-based messages.
    /// </summary>
    /// <returns></returns>
    IMessenger GetMessenger();

    /// <summary>
    /// Returns the current ownder of the input dialog returned by this service.
    /// </summary>
    /// <returns></returns>
    object GetDialogOwner();

    /// <summary>
    /// Switches dialog animations on or off for every dialog this service shows.
    /// </summary>
    bool ShowAnimations { get; set; }

    /// <summary>
    /// Shows the user a simple input dialog.
    /// Returns the user input.
    /// </summary>
    /// <param name="message">the dialog message</param>
    /// <param name="title">the dialog title</param>
    /// <returns></returns>
    Task<InputDialogResult> SendUserInputRequest(string? message = "", string? title = "", string? suggestion="");

    /// <summary>
    /// Shows a file dialog and returns the user input.
    /// </summary>
    /// <param name="fileFilter"></param>
    /// <param name="allowMultiSelect"></param>
    /// <param name="startupLocation"></param>
    /// <returns></returns>
    MultipleInputDialogResult SendFilePathRequest(string? fileFilter = "", bool allowMultiSelect = false, string startupLocation = null);

    /// <summary>
    /// Shows a directory dialog and returns the user input.
    /// </summary>
    /// <param name="allowMultiSelect"></param>
    /// <param name="startupLocation"></param>
    /// <returns></returns>
    MultipleInputDialogResult SendDirectoryPathRequest(bool allowMultiSelect = false, string startupLocation = null);

    /// <summary>
    /// Displays the user a simple selection dialog where only one entry needs to be selected.
    /// Returns the user selection.
    /// </summary>
    /// <param name="message">the dialog message</param>
    /// <param name="title">the dialog title</param>
    /// <param name="possibleChoices">the possible choice values</param>
    Task<InputDialogResult> SendSimpleSelectionRequest(List<string> possibleChoices, string? message = "", string? title = "");

    /// <summary>
    /// Displays the user a simple selection dialog where none, one or multiple entries can be selected.
    /// Returns the user selection.
    /// </summary>
    /// <param name="message">the dialog message</param>
    /// <param name="title">the dialog title</param>
    /// <param name="possibleChoices">the possible choice values</param>
    /// <param name="preselectedChoices">the choices, that are selected when the dialog is shown</param>
    /// <param name="multipleChoicesAllowed">if multiple selections are permitted</param>
    Task<MultipleInputDialogResult> SendValueSelectionRequest(List<string> possibleChoices, List<string> preselectedChoices = null, bool multipleChoicesAllowed = false, string? message = "", string? title = "");

    /// <summary>
    /// Displays the user a simple selection dialog where none, one or multiple entries can be selected. 
    /// The choice entries are generic type elements.
    /// Returns the user selection.
    /// </summary>
    /// <param name="message">the dialog message</param>
    /// <param name="title">the dialog title</param>
    /// <param name="possibleChoices">the possible choice values</param>
    /// <param name="preselectedChoices">the choices, that are selected when the dialog is shown</param>
    /// <param name="multipleChoicesAllowed">if multiple selections are permitted</param>
    /// 
    Task<ObservableCollection<GenericDialogSelectable>> SendGenericSelectionRequest(
        ObservableCollection<GenericDialogSelectable> possibleChoices,
        ObservableCollection<GenericDialogSelectable> preselectedChoices = null,
        bool multipleChoicesAllowed = false,
        string? message = "",
        string? title = "");

    /// <summary>
    /// Displays the user a simple selection dialog where none, one or multiple entries can be selected. 
    /// The choice entries are a tuple, containing a value string and a description. This tuple is then flattened to only contain the value string.
    /// It is a list of pairs of values and descriptions.
    /// Returns the user selection.
    /// </summary>
    /// <param name="message">the dialog message</param>
    /// <param name="title">the dialog title</param>
    /// <param name="possibleChoices">the possible choice values</param>
    /// <param name="multipleChoicesAllowed">if multiple selections are permitted</param>
    Task<MultipleInputTupleDialogResult> SendValueDescriptionTupleSelectionRequest(List<(string, string)> possibleChoices, bool multipleChoicesAllowed = false, string? message = "", string? title = "");

    /// <summary>
    /// The preselected color is the one shown when the dialog opens.
    /// </summary>
    Task<ColorDialogResult> SendColorSelectionRequest(DialogColor preselectedColor, string? message = "", string? title = "");

    /// <summary>
    /// Displays a notification (like a toast notification).
    /// Returns true, if notification was shown, otherwise false.
    /// </summary>
    /// <param name="title">the notification description</param>
    /// <param name="message">the notification content</param>
    Task<bool> SendNotification(string? title, string? message);

    /// <summary>
    /// Shows a short toast message; unlike SendNotification it reports no result.
    /// </summary>
    Task SendToast(string message);


    /// <summary>
    /// Shows a dialog where the user can select between yes, no and cancel.
    /// </summary>
    /// <param name="title">The title.</param>
    /// <param name="message">The message.</param>
    /// <param name="messageIdentifier">The message identifier.</param>
    /// <param name="buttonFocus">The button focus.</param>
    /// <param name="dontAskMeAgain">if set to <c>true</c> [dont ask me again].</param>
    /// <param name="defaultAnswer">The default answer.</param>
    /// <returns></returns>
    Task<YesNoCancelMessageResults> SendYesNoCancelRequest(string title, string message, string messageIdentifier, YesNoCancelDialogButtonFocus buttonFocus = YesNoCancelDialogButtonFocus.Negative, bool dontAskMeAgain = false, YesNoCancelDialogResult defaultAnswer = YesNoCancelDialogResult.Cancel, DialogIconKind iconKind = DialogIconKind.QuestionMark);

    /// <summary>
    /// Shows a dialog, where the user can enter a password.
    /// </summary>
    /// <param name="title">The title.</param>
    /// <param name="message">The message.</param>
    /// <returns></returns>
    Task<PasswordDialogResult> SendPasswordRequest(string title, string message);

    /// <summary>
    /// Sends a dialog with a numpad password input to the user.
    /// </summary>
    /// <param name="showInput">Whether the input should be shown in asterisks or not.</param>
    /// <param name="verificationFunction">A function where the password is validated. Must be in the form of a Func<string, bool>. Param string is the input password, boolean is the answer (true = ok, false = rejection).</param>
    /// <param name="passwordIncorrectMessage">Optional message that should be shown if the user input password fails</param>
    Task<string> SendNumpadPasswordRequest(bool showInput, System.Func<string, bool> verificationFunction = null, string passwordIncorrectMessage = "Password incorrect");

    /// <summary>
    /// Shows a dialog to the user, where username and password are requested.
    /// </summary>
    /// <param name="title">The title.</param>
    /// <param name="message">The message.</param>
    /// <returns></returns>
    Task<(string? Username, string? Password)> SendLoginRequest(string title, string message);
}
