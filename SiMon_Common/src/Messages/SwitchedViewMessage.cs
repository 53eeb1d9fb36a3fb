using System;

namespace SiMon_Common.Messages;

//Message is used to inform of a windows top-level viewmodel having switched view.
//The body contains the viewmodel type
//This message type is registered as an unbound message, meaning that all
// views are allowed to send and register this type of message, independent from
// the corresponding workspace window they belong to
public class SwitchedViewMessage(Type targetType)
{
    /// <summary>
    /// Holds the type switched to, not an instance. No IViewModel check is made here.
    /// </summary>
    public Type TargetType { get; } = targetType;
}
