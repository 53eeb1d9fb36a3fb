/*
 * Each message derives from AsyncRequestMessage<T>, where T is the answer type: the sender awaits
 * the message, a receiver supplies the answer once through Reply, and awaiting a message that got
 * no reply throws. All properties are get-only and set from the primary constructor, so a message
 * cannot change after it is sent; list and collection arguments are held by reference, not copied.
 * Optional strings default to empty strings, yet their nullable types still let callers pass null.
 */
using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Enums;
using SiMon_Common.Interfaces;
using SiMon_Common.Models;
using SiMon_Common.ReturnValues;

namespace SiMon_Common.Messages.Async;

// Request messages a dialog service sends to the view that shows the dialog; the view replies
// with the user's answer. Their parameters are those of the IBasicDialogService methods.

public class NotificationMessageAsync(string? title, string? message) : AsyncRequestMessage<bool>, IMessage
{
    /// <summary>
    /// Both are required arguments that may be null.
    /// </summary>
    public string? Title { get; } = title;
    public string? Message { get; } = message;
}

public class RequestColorMessageAsync(DialogColor preselectedColor, string? message = "", string? title = "")
    : AsyncRequestMessage<ColorDialogResult>, IMessage
{
    /// <summary>
    /// The color the dialog opens with; the answer is a ColorDialogResult holding the picked
    /// DialogColor or Cancelled.
    /// </summary>
    public DialogColor PreselectedColor { get; } = preselectedColor;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

public class RequestGenericSelectionMessageAsync(ObservableCollection<GenericDialogSelectable> possibleChoices,
    ObservableCollection<GenericDialogSelectable>? preselectedChoices = null, bool multipleChoicesAllowed = false,
    string? message = "", string? title = "")
    : AsyncRequestMessage<ObservableCollection<GenericDialogSelectable>>, IMessage
{
    public ObservableCollection<GenericDialogSelectable> PossibleChoices { get; } = possibleChoices;
    /// <summary>
    /// A null argument becomes a new empty collection, so receivers can enumerate it without a null
    /// check.
    /// </summary>
    public ObservableCollection<GenericDialogSelectable> PreselectedChoices { get; } = preselectedChoices ?? [];
    public bool MultipleChoicesAllowed { get; } = multipleChoicesAllowed;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

public class RequestValueFromSelectionMessageAsync(List<string> possibleChoices, List<string>? preselectedChoices = null,
    bool multipleChoicesAllowed = false, string? message = "", string? title = "")
    : AsyncRequestMessage<MultipleInputDialogResult>, IMessage
{
    public List<string> PossibleChoices { get; } = possibleChoices;
    /// <summary>
    /// Same rule as for the generic selection: null turns into an empty list.
    /// </summary>
    public List<string> PreselectedChoices { get; } = preselectedChoices ?? [];
    public bool MultipleChoicesAllowed { get; } = multipleChoicesAllowed;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

public class RequestValueDescriptionTupleFromSelectionMessageAsync(List<(string, string)> possibleChoices,
    bool multipleChoicesAllowed = false, string? message = "", string? title = "")
    : AsyncRequestMessage<MultipleInputTupleDialogResult>, IMessage
{
    /// <summary>
    /// The constructor's unnamed tuples gain the names Value and Description here; tuple names
    /// exist only at compile time, so this is the same list.
    /// </summary>
    public List<(string Value, string Description)> PossibleChoices { get; } = possibleChoices;
    public bool MultipleChoicesAllowed { get; } = multipleChoicesAllowed;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

public class RequestPasswordMessageAsync(string title, string message) : AsyncRequestMessage<PasswordDialogResult>, IMessage
{
    /// <summary>
    /// Title and message are non-nullable here and have no defaults, so the caller must supply
    /// both.
    /// </summary>
    public string Title { get; } = title;
    public string Message { get; } = message;
}

public class RequestNumpadPasswordMessageAsync(bool showInput, Func<string, bool>? verificationFunction = null,
    string passwordIncorrectMessage = "Password incorrect")
    : AsyncRequestMessage<string>, IMessage
{
    public bool ShowInput { get; } = showInput;
    /// <summary>
    /// May be null, in which case the receiver has no check to run on the entered string;
    /// PasswordIncorrectMessage defaults to a fixed English text.
    /// </summary>
    public Func<string, bool>? VerificationFunction { get; } = verificationFunction;
    public string PasswordIncorrectMessage { get; } = passwordIncorrectMessage;
}

public class RequestLoginMessageAsync(string title, string message)
    : AsyncRequestMessage<(string? Username, string? Password)>, IMessage
{
    /// <summary>
    /// The answer is a tuple of username and password, either of which may be null.
    /// </summary>
    public string Title { get; } = title;
    public string Message { get; } = message;
}

public class YesNoCancelRequestMessageAsync(string title, string message, string messageIdentifier,
    YesNoCancelDialogButtonFocus buttonFocus = YesNoCancelDialogButtonFocus.Negative, bool dontAskMeAgain = false,
    YesNoCancelDialogResult defaultAnswer = YesNoCancelDialogResult.Cancel, DialogIconKind iconKind = DialogIconKind.QuestionMark)
    : AsyncRequestMessage<YesNoCancelMessageResults>, IMessage
{
    public string Title { get; } = title;
    public string Message { get; } = message;
    public string MessageIdentifier { get; } = messageIdentifier;
    /// <summary>
    /// By default the Negative button gets the focus, the dialog shows a question mark,
    /// DefaultAnswer is Cancel and DontAskMeAgain starts false.
    /// </summary>
    public YesNoCancelDialogButtonFocus ButtonFocus { get; } = buttonFocus;
    public bool DontAskMeAgain { get; } = dontAskMeAgain;
    public YesNoCancelDialogResult DefaultAnswer { get; } = defaultAnswer;
    public DialogIconKind IconKind { get; } = iconKind;
}

public class RequestUserInputMessageAsync(string? message = "", string? title = "", string? suggestion = "")
    : AsyncRequestMessage<InputDialogResult>, IMessage
{
    /// <summary>
    /// All three default to empty strings but accept null, so a receiver must handle both.
    /// </summary>
    public string? Message { get; } = message;
    public string? Title { get; } = title;
    public string? Suggestion { get; } = suggestion;
}

//Asks the view for the XAML type (element name) the user picks.
public class RequestXamlTypeMessageAsync(string? message = "", string? title = "")
    : AsyncRequestMessage<InputDialogResult>, IMessage
{
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

//Tells the user which dependencies are missing; the reply tells whether to go on anyway.
public class MissingPackageMessageAsync(List<(MissingDependencyType Type, string Name)> missingDependencies)
    : AsyncRequestMessage<bool>, IMessage
{
    /// <summary>
    /// Each entry pairs the kind of a missing dependency with its name.
    /// </summary>
    public List<(MissingDependencyType Type, string Name)> MissingDependencies { get; } = missingDependencies;
}

//Asks the view for the trigger data konfig the user picks.
public class RequestTriggerMessageAsync(List<string> possibleTriggers, string? message = "", string? title = "")
    : AsyncRequestMessage<InputDialogResult>, IMessage
{
    /// <summary>
    /// The answer is an InputDialogResult, holding the chosen string or Cancelled.
    /// </summary>
    public List<string> PossibleTriggers { get; } = possibleTriggers;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}

//Asks the view for the image the user picks (by its identifier).
public class RequestImageSelectionMessageAsync(List<string> imageIdentifiers, string? message = "", string? title = "")
    : AsyncRequestMessage<InputDialogResult>, IMessage
{
    /// <summary>
    /// The identifiers offered for the choice; as with triggers, the answer is an
    /// InputDialogResult.
    /// </summary>
    public List<string> ImageIdentifiers { get; } = imageIdentifiers;
    public string? Message { get; } = message;
    public string? Title { get; } = title;
}
