/*
 * Event data carrying one clsDataKonfig instance, exposed read-only as DK.
 */
using SiMon_Classes;

using System;

namespace IxvaNor.Library.Events
{
    public class DataKonfigEventArgs : EventArgs
    {
        public DataKonfigEventArgs(clsDataKonfig dk) => DK = dk;

        public clsDataKonfig DK { get; }
    }
}
