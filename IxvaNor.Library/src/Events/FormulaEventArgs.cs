/*
 * Event data carrying one FormulaInstance, exposed read-only and set only by the constructor.
 */
using IxvaNor.Library.Services;

using System;

namespace IxvaNor.Library.Events
{
    public class FormulaEventArgs : EventArgs
    {
        public FormulaEventArgs(FormulaInstance formula) => Formula = formula;

        public FormulaInstance Formula { get; }
    }
}
