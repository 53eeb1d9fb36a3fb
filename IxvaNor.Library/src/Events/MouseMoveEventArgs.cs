/*
 * Mouse position in plot coordinates, with X and Y copied from it at construction so both forms
 * agree.
 */
using ScottPlot;

using System;

namespace IxvaNor.Library.Events
{
    public class MouseMoveEventArgs : EventArgs {
        public MouseMoveEventArgs(Coordinates cords)
        {
            Cords = cords;
            X = cords.X;
            Y = cords.Y;
        }

        public Coordinates Cords { get; }

        public double X { get; }

        public double Y { get; }
    }
}
