using SiMon_Classes;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SiMon_Common.Interfaces.Services
{
    /// <summary>
    /// Answers which data konfigs are marked safe or user created.
    /// </summary>
    public interface IDataKonfigVisibilityService
    {
        /// <summary>
        /// Returns whether the given data konfig has been marked as safe to use.
        /// </summary>
        /// <param name="dk"></param>
        /// <returns></returns>
        bool IsDataKonfigSafe(clsDataKonfig dk);

        /// <summary>
        /// Returns all defined safe to use data konfigs.
        /// </summary>
        /// <returns></returns>
        List<clsDataKonfig> GetSafeToUseDataKonfigs();



        /// <summary>
        /// Returns whether the given data konfig has been marked to be a user created data konfig.
        /// </summary>
        /// <param name="dk"></param>
        /// <returns></returns>
        bool IsDataKonfigUserCreated(clsDataKonfig dk);

        /// <summary>
        /// Returns all defined user created data konfigs.
        /// </summary>
        /// <returns></returns>
        List<clsDataKonfig> GetUserCreatedDataKonfigs();
    }
}
