using System;

using CommunityToolkit.Mvvm.Messaging;

using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//Message is used to inform the mainview viewmodel to switch the current
// view to a new viewmodel. The message body contains a viewmodel type.
// The body is also used to pass on payload(s) to the new page)
public class SwitchViewMessage(Type targetType, object? payload = null, bool canNavigateBack = false)
{
    //A viewmodel type (which implements IViewModel)
    public Type TargetType { get; } = targetType;
    //The payload passed on to the new viewmodel
    public object? Payload { get; } = payload;
    //wheather the destination view can navigate back via its navigation buttons or not.
    public bool CanNavigateBack { get; } = canNavigateBack;
}

//The extensions provide means to send messages without a constructed message
public static class SwitchViewMessageExtensions
{
    //Allows creating switch messages using a type argument
    public static void SendSwitchContentMessage<T>(
        this IMessenger messenger, object? payload = null, bool canNavigateBack = false
    )
    {
        // Forwards to the Type overload, so the IViewModel check also runs for generic calls.
        SendSwitchContentMessage(messenger, typeof(T), payload, canNavigateBack);
    }

    //Allows using a type variable, to switch to a named view type
    public static void SendSwitchContentMessage(
        this IMessenger messenger, Type type, object? payload = null, bool canNavigateBack = false 
    )
    {
        // Checked before sending, so messages sent through these helpers always target an
        // IViewModel type. A null type throws here.
        if (!type.IsAssignableTo(typeof(ViewModels.IViewModel)))
        {
            throw new InvalidOperationException(
                $"Can only switch to viewmodels implementing {nameof(ViewModels.IViewModel)}"
            );
        }
        // The returned message is discarded, since SwitchViewMessage has no reply to wait for.
        _ = messenger.Send(new SwitchViewMessage(type, payload, canNavigateBack));
    }
}
