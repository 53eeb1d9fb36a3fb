using System.Globalization;
using SiMon_Classes;
using SiMon_Common.Models;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// The languages the application offers and the one stored in the settings.
/// </summary>
public interface ILocalisationService
{
    Dictionary<LocalisationType, LocalisationHelper> AvailableLocalisations { get; }

    /// <summary>
    /// Returns the localisation whose identifier equals the key, or null.
    /// </summary>
    LocalisationHelper? MatchLocalisationString(string key);

    Task<CultureInfo> GetStoredCultureInfo();
    Task<LocalisationHelper> GetStoredLocalisationHelper();
    Task<LocalisationType> GetStoredLocalisationType();
    Task<string> GetStoredLocalisationIdentifier();

    CultureInfo GetDefaultCultureInfo();
    LocalisationType GetDefaultLocalisation();
    LocalisationHelper GetDefaultLocalisationHelper();
    string GetDefaultLocalisationIdentifier();
}
