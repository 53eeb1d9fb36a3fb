/*
 * Event data for a confirmed time range, carrying start and end dates and an IsSaveOnly flag; all
 * three are read-only after construction.
 */
using IxvaNor.Library.Models;
using System;

namespace IxvaNor.Library.Events
{
    public class TimeSpanConfirmedEventArgs : EventArgs
    {
        public TimeSpanConfirmedEventArgs(bool isSaveOnly, 
            DiagramDateWrapper fromDate, DiagramDateWrapper toDate)
        {
            IsSaveOnly = isSaveOnly;
            FromDate = fromDate;
            ToDate = toDate;
        }

        public bool IsSaveOnly { get; }
        public DiagramDateWrapper FromDate { get; }
        public DiagramDateWrapper ToDate { get; }
    }
}
