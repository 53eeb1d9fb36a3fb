/*
 * Names the side or corner a resize acts on, with None for no resize.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum ResizeDirection
    {
        None,
        Left,
        Right,
        Top,
        Bottom,
        TopLeft,
        TopRight,
        BottomLeft,
        BottomRight
    }
}
