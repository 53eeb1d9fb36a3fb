/*
 * Event args a handler can answer; AnswerWasSet tells a given answer, even a null one, apart from
 * no answer.
 */
namespace SiMon_Common.Models;

public class RequestDataKonfigSelectionEventArgs : EventArgs
{
    public bool AnswerWasSet { get; private set; }
    public string AnswerValue { get; private set; }

    public void Answer(string answer)
    {
        AnswerValue = answer;
        AnswerWasSet = true;
    }

}
