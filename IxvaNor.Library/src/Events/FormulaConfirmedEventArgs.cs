/*
 * Event data for a confirmed formula; unlike FormulaEventArgs, its FormulaInstance property stays
 * settable after construction.
 */
using IxvaNor.Library.Services;
using System;

namespace IxvaNor.Library.Events
{
    public class FormulaConfirmedEventArgs : EventArgs
    {
        public FormulaConfirmedEventArgs(FormulaInstance instance)
        {
            FormulaInstance = instance;
        }

        public FormulaInstance FormulaInstance { get; set; }
    }
}
