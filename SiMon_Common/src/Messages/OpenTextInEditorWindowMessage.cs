namespace SiMon_Common.Messages;

//The message is a message to open a text modal for showing the text as a document
public class OpenTextInEditorWindowMessage(string windowTitle, string editorText, bool openAsDialog = true)
{
    public string WindowTitle { get; } = windowTitle;
    public string EditorText { get; } = editorText;
    /// <summary>
    /// Defaults to true, so the editor opens as a dialog unless told otherwise.
    /// </summary>
    public bool OpenAsDialog { get; } = openAsDialog;
}
