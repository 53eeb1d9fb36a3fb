using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

//The messages tells all subscribers, wheather there are issues in the 
// host configuration or not.
// Usually used by the view models
public class ConfigIssuesMessage(bool hasIssues, int issueCount) : IMessage
{
    /// <summary>
    /// HasIssues and IssueCount are passed separately, and nothing here ties one to the other.
    /// </summary>
    public bool HasIssues { get; } = hasIssues;
    public int IssueCount { get; } = issueCount;
}
