/*
 * Delegate signature for events whose data is a ContainerBoolChangedEventArgs.
 */
namespace IxvaNor.Library.Events.Handler
{
    public delegate void ContainerBoolChangedEventHandler(object sender, ContainerBoolChangedEventArgs e);
}
