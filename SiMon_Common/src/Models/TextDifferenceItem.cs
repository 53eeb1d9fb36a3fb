/*
 * Describes areas of text and diff results over them: the base class holds a line number, one
 * subclass adds start and end offsets, another marks a whole line, and TextDifferenceItem pairs an
 * offset area with a DiffMatchPatch operation and exposes display values for the line, the
 * operation symbol and the changed length.
 */
using DiffMatchPatch;

namespace SiMon_Common.Models;

public class TextAreaBase
{
    public int LineNumber { get; set; }

    public TextAreaBase(int lineNumber)
    {
        LineNumber = lineNumber;
    }
}

public class TextAreaIdentifier : TextAreaBase
{
    public TextAreaIdentifier(int lineNumber, int startOffset, int endOffset) : base(lineNumber)
    {
        StartOffset = startOffset;
        EndOffset = endOffset;
    }

    public int StartOffset { get; set; }
    public int EndOffset { get; set; }
}

public class FullLineIdentifier : TextAreaBase
{
    public FullLineIdentifier(int lineNumber) : base(lineNumber)
    {
    }
}

public class TextDifferenceItem
{
    public TextAreaIdentifier TextArea { get; set; }
    public Operation Operation { get; set; }

    /// <summary>
    /// Line, TextAreaInfo and ChangedCharacterAmount all read TextArea, so a null area makes them
    /// throw.
    /// </summary>
    public int Line => TextArea.LineNumber;

    public string TextAreaInfo
    {
        get
        {
            return $"Line: {TextArea.LineNumber}";
        }
    }

    public string OperationShortcut
    {
        get
        {
            // Maps each operation to a one-character symbol; any other value shows "?".
            switch (Operation)
            {
                case Operation.DELETE: return "-";
                case Operation.INSERT: return "+";
                case Operation.EQUAL: return "=";
                default: return "?";
            }
        }
    }

    public int ChangedCharacterAmount
    {
        // Abs keeps the count positive when the offsets are reversed: start 10 and end 4 give 6.
        get => Math.Abs(TextArea.EndOffset - TextArea.StartOffset);
    }

    public TextDifferenceItem(TextAreaIdentifier textArea, Operation operation)
    {
        TextArea = textArea;
        Operation = operation;
    }

}
