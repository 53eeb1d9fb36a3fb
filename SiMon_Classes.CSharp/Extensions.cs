/*
 * Adds the items one at a time in enumeration order, so the collection raises a separate change
 * notification for each item.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace SiMon_Classes.CSharp.Extensions
{
    public static class ObservableCollectionExtensions
    {
        public static void AddRange<T>(this ObservableCollection<T> collection, IEnumerable<T> items)
        {
            foreach (T item in items)
                collection.Add(item);
        }
    }
}
