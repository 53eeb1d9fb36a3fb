using SiMon_Common.Interfaces;
using System.Collections.Generic;
using SiMon_Classes;

namespace SiMon_Common.Messages;

//This message is a intention message, which instructs the mainwindow to push the new settings
// to the controllers, and to the respective datakonfig value
public class PushDataKonfigValueMessage(
    List<clsDataKonfig> dataKonfigs, object? value, bool pushImmediately = false
) : IMessage
{
    public List<clsDataKonfig> DataKonfigs { get; } = dataKonfigs;
    /// <summary>
    /// May be null. A single Value is carried for every entry in DataKonfigs.
    /// </summary>
    public object? Value { get; } = value;
    public bool PushImmediately { get; } = pushImmediately;
}
