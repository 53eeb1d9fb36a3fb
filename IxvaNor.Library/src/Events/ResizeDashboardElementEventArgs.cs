/*
 * Event data for resizing a dashboard element: the direction, the new size value and the element
 * affected. Only Direction can change after construction, while the target and the value are
 * read-only.
 */
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models.Enums;

using System;

namespace IxvaNor.Library.Events
{
    public class ResizeDashboardElementEventArgs : EventArgs
    {
        public ResizeDashboardElementEventArgs(ResizeDirection direction, int newValue, IDashboardElement targetElement)
        {
            Direction = direction;
            TargetElement = targetElement;
            NewValue = newValue;
        }

        public ResizeDirection Direction { get; set; }

        public IDashboardElement TargetElement { get; }

        public int NewValue { get; }
    }
}
