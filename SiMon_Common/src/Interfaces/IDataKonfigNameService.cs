/*
 * Declares checks that sort a clsDataKonfig as safe or unsafe, user- or system-created, or
 * trigger, a push decision weighed against a debug level, and list getters that return each of
 * these groups.
 */
using System.Collections.Generic;
using SiMon_Classes;

namespace SiMon_Common.Interfaces
{
    public interface IDataKonfigNameService
    {
        bool IsDataKonfigSafe(clsDataKonfig dk);
        bool IsDataKonfigUnsafe(clsDataKonfig dk);
        bool IsDataKonfigUserCreated(clsDataKonfig dk);
        bool IsDataKonfigSystemCreated(clsDataKonfig dk);
        bool IsDataKonfigTriggerDK(clsDataKonfig dk);
        bool ShouldDataKonfigBePushed(clsDataKonfig dk, int debugLevel);
        /// <summary>
        /// This overload takes only the dksname string, for callers that hold no clsDataKonfig
        /// instance.
        /// </summary>
        bool ShouldDataKonfigBePushed(string dksname, int debugLevel);

        List<clsDataKonfig> GetSafeDataKonfigs();
        List<clsDataKonfig> GetUnsafeDataKonfigs();
        List<clsDataKonfig> GetUserCreatedDataKonfigs();
        List<clsDataKonfig> GetSystemCreatedDataKonfigs();

        /// <summary>
        /// Returns all Trigger dks
        /// </summary>
        /// <returns></returns>
        List<clsDataKonfig> GetTriggerDKs();

        /// <summary>
        /// returns all page configuration dks
        /// </summary>
        /// <returns></returns>
        List<clsDataKonfig> GetPageConfigDKs();
    }
}
