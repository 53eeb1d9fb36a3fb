/*
 * Delegate signature for events reporting a container's color change through
 * ContainerColorChangedEventArgs.
 */
namespace IxvaNor.Library.Events.Handler
{
    public delegate void ContainerColorChangedEventHandler(object sender, ContainerColorChangedEventArgs e);
}
