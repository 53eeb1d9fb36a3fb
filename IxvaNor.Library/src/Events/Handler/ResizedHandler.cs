/*
 * Delegate signature for events carrying ResizeDashboardElementEventArgs when a dashboard element
 * is resized.
 */
namespace IxvaNor.Library.Events.Handler
{
    public delegate void ResizedHandler(object sender, ResizeDashboardElementEventArgs e);
}
