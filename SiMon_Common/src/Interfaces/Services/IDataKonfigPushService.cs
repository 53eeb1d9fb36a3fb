using SiMon_Classes;
using System.Linq.Expressions;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Pushes values to KRL steps described by data konfigs.
/// </summary>
public interface IDataKonfigPushService
{
    /// <summary>
    /// Pushes the given value to the KRL step given by the data konfig.
    /// </summary>
    /// <param name="dataKonfig">the Data Konfig defining the push destination</param>
    /// <param name="value">the value, that is supposed to be pushed</param>
    void PushDataKonfigValue(clsDataKonfig dataKonfig, object value);

    /// <summary>
    /// Pushes the given value to the KRL step given by the specific data konfig. 
    /// Only works, if the data konfig is contained by the collection exposed by this class for usage.
    /// </summary>
    /// <param name="dkSName">the DKs Shortname</param>
    /// <param name="value">the value, that is supposed to be pushed</param>
    void PushDataKonfigValue(string dkSName, object value);
}
