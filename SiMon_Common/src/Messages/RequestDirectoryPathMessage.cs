using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using System.Collections.Generic;

namespace SiMon_Common.Messages;

//This message is a request message, which instructs the window receiving the message
// to open up a directory selection dialog. The response will be sent back with a result
// which holds wheather the dialog has ben cancelled and an optional directory path / paths
public class RequestDirectoryPathMessage(bool allowMultiSelection = false, string? startupLocation = null)
    : RequestMessage<RequestDirectoryPathMessageResults>, IMessage
{
    public bool AllowMultiSelection { get; } = allowMultiSelection;
    public string? StartupLocation { get; } = startupLocation;
}

//The message response containing wheather the dialog has been cancelled or not,
// and a list of directory paths.
public class RequestDirectoryPathMessageResults
{
    /// <summary>
    /// Used only by CancelledResult, so a cancelled result has an empty Filepaths list, never null.
    /// </summary>
    private RequestDirectoryPathMessageResults()
    { }

    public RequestDirectoryPathMessageResults(string filepath)
    {
        // Works because the Filepaths initializer runs before this body.
        Filepaths.Add(filepath);
    }

    public RequestDirectoryPathMessageResults(IEnumerable<string> filepaths)
    {
        // A null sequence throws. An empty one gives a result that is not cancelled yet holds no
        // paths.
        Filepaths.AddRange(filepaths);
    }

    public static RequestDirectoryPathMessageResults
        CancelledResult  => new RequestDirectoryPathMessageResults() { Cancelled = true };

    public bool Cancelled { get; private set; } = false;
    public List<string> Filepaths { get; } = [];
}
