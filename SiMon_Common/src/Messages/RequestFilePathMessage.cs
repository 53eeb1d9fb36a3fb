using CommunityToolkit.Mvvm.Messaging.Messages;
using SiMon_Common.Interfaces;
using System.Collections.Generic;

namespace SiMon_Common.Messages;

//This message is a request message, which instructs the window receiving the message
// to open up a file selection dialog. The response will be sent back with a result
// which holds wheather the dialog has ben cancelled and an optional res filepath / filepaths
public class RequestFilePathMessage(
    string? fileFilter = "", bool allowMultiSelection = false, string? startupLocation = null
) : RequestMessage<RequestFilePathMessageResults>, IMessage
{    
    /// <summary>
    /// Defaults to an empty string and may also be null.
    /// </summary>
    public string? FileFilter { get; } = fileFilter;
    public bool AllowMultiSelection { get; } = allowMultiSelection;
    public string? StartupLocation { get; } = startupLocation;
}

//The message response containing wheather the dialog has been cancelled or not,
// and a list of filepaths.
public class RequestFilePathMessageResults
{
    private RequestFilePathMessageResults()
    {}

    public RequestFilePathMessageResults(string filepath)
    {
        // A null filepath is added as it is, so the list may then hold a null entry.
        Filepaths.Add(filepath);
    }

    public RequestFilePathMessageResults(IEnumerable<string> filepaths)
    {
        // A null sequence throws. An empty one gives a result that is not cancelled and has no
        // paths.
        Filepaths.AddRange(filepaths);
    }

    public static RequestFilePathMessageResults 
        CancelledResult  => new RequestFilePathMessageResults() { Cancelled = true };

    public bool Cancelled { get; private set; } = false;
    public List<string> Filepaths { get; } = [];
}
