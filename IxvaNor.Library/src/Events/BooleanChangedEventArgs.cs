/*
 * Event data holding one read-only boolean, fixed when the args object is constructed.
 */
using System;

namespace IxvaNor.Library.Events
{
    public class BooleanChangedEventArgs : EventArgs
    {
        public bool NewValue { get; }

        public BooleanChangedEventArgs(bool newValue)
        {
            NewValue = newValue;
        }
    }
}
