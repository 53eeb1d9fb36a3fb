using CommunityToolkit.Mvvm.Messaging;
using SiMon_Common.Messages;
using SiMon_Common.Messages.Async;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Dialog service whose request handling can be replaced per message type; every Register method
/// has a matching Unregister method.
/// </summary>
public interface ICustomizableSimonDialogService : ISimonDialogService
{
    /// <summary>
    /// Registers itself as the handler for toast and dialog requests.
    /// </summary>
    void RegisterHandler();

    /// <summary>
    /// Registers the given handler for notification messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterNotificationMessageHandler(MessageHandler<object, NotificationMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for color request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestColorMessageHandler(MessageHandler<object, RequestColorMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for generic selection request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestGenericSelectionMessageHandler(MessageHandler<object, RequestGenericSelectionMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for value selection request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestValueFromSelectionMessageHandler(MessageHandler<object, RequestValueFromSelectionMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for value & description selection request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestValueDescriptionTupleFromSelectionMessageHandler(MessageHandler<object, RequestValueDescriptionTupleFromSelectionMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for password request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestPasswordMessageHandler(MessageHandler<object, RequestPasswordMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for numpad password request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestNumpadPasswordMessageHandler(MessageHandler<object, RequestNumpadPasswordMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for login request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestLoginMessageHandler(MessageHandler<object, RequestLoginMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for yes-no-cancel request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterYesNoCancelRequestMessageHandler(MessageHandler<object, YesNoCancelRequestMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for user input request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterUserInputMessageHandler(MessageHandler<object, RequestUserInputMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for filepath request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestFilePathMessageHandler(MessageHandler<object, RequestFilePathMessage> handler);

    /// <summary>
    /// Registers the given handler for directory path request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestDirectoryPathMessageHandler(MessageHandler<object, RequestDirectoryPathMessage> handler);

    /// <summary>
    /// Registers the given handler for open code editor request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterOpenCodeEditorMessageHandler(MessageHandler<object, OpenTextInEditorWindowMessage> handler);

    /// <summary>
    /// Registers the given handler for XAML type request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestXamlTypeMessageHandler(MessageHandler<object, RequestXamlTypeMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for missing manage package request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterMissingPackagesMessageHandler(MessageHandler<object, MissingPackageMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for trigger request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestTriggerMessageHandler(MessageHandler<object, RequestTriggerMessageAsync> handler);

    /// <summary>
    /// Registers the given handler for image selection request messages.
    /// </summary>
    /// <param name="handler"></param>
    void RegisterRequestImageSelectionMessageHandler(MessageHandler<object, RequestImageSelectionMessageAsync> handler);


    /// <summary>
    /// Unregisters the handler for toast and dialog requests.
    /// </summary>
    void UnregisterHandler();

    /// <summary>
    /// Unregisters the handler for notification messages.
    /// </summary>
    void UnregisterNotificationMessageHandler();

    /// <summary>
    /// Unregisters the handler for color request messages.
    /// </summary>
    void UnregisterRequestColorMessageHandler();

    /// <summary>
    /// Unregisters the handler for generic selection request messages.
    /// </summary>
    void UnregisterGenericSelectionMessageHandler();

    /// <summary>
    /// Unregisters the handler for value selection request messages.
    /// </summary>
    void UnregisterRequestValueFromSelectionMessageHandler();

    /// <summary>
    /// Unregisters the handler for value & description selection request messages.
    /// </summary>
    void UnregisterRequestValueDescriptionTupleFromSelectionMessageHandler();

    /// <summary>
    /// Unregisters the handler for password request messages.
    /// </summary>
    void UnregisterRequestPasswordMessageHandler();

    /// <summary>
    /// Unregisters the handler for numpad password request messages.
    /// </summary>
    void UnregisterRequestNumpadPasswordMessageHandler();

    /// <summary>
    /// Unregisters the handler for login request messages.
    /// </summary>
    void UnregisterRequestLoginMessageHandler();

    /// <summary>
    /// Unregisters the handler for yes-no-cancel request messages.
    /// </summary>
    void UnregisterYesNoCancelRequestMessageHandler();

    /// <summary>
    /// Unregisters the handler for user input request messages.
    /// </summary>
    void UnregisterUserInputMessageHandler();

    /// <summary>
    /// Unregisters the handler for filepath request messages.
    /// </summary>
    void UnregisterRequestFilePathMessageHandler();

    /// <summary>
    /// Unregisters the handler for directory path request messages.
    /// </summary>
    void UnregisterRequestDirectoryPathMessageHandler();

    /// <summary>
    /// Unregisters the handler for open code editor request messages.
    /// </summary>
    void UnregisterOpenCodeEditorMessageHandler();

    /// <summary>
    /// Unregisters the handler for XAML type request messages.
    /// </summary>
    void UnregisterRequestXamlTypeMessageHandler();

    /// <summary>
    /// Unregisters the handler for missing manage package request messages.
    /// </summary>
    void UnregisterMissingPackagesMessageHandler();

    /// <summary>
    /// Unregisters the handler for trigger request messages.
    /// </summary>
    void UnregisterRequestTriggerMessageHandler();

    /// <summary>
    /// Unregisters the handler for image selection request messages.
    /// </summary>
    void UnregisterRequestImageSelectionHandler();
}
