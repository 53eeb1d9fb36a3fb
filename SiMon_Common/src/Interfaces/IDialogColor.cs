namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Lets a dialog expose a color without depending on a UI framework color type.
    /// </summary>
    public interface IDialogColor
    {
        /// <summary>
        /// The color of the dialog.
        /// </summary>
        object Color { get; }
    }
}
