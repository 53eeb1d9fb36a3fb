/*
 * Offers the two supported languages, English and German, and resolves the language stored under
 * the setting key Localisation into its helper, culture, type or identifier. The table is built
 * once in the constructor. Each stored lookup reads the setting through the injected storage,
 * using the English enum description as the default, and matches that text against the enum
 * descriptions.
 */
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Models;
using SiMon_Classes;
using System.Globalization;

namespace SiMon_Common.Services;

public sealed class LocalisationService : ILocalisationService
{
    private readonly ILocalStorageService _LocalStorageService;

    public LocalisationService(ILocalStorageService localStorageService)
    {
        _LocalStorageService = localStorageService ?? throw new ArgumentNullException(nameof(localStorageService));
        AvailableLocalisations = CreateLocalisations();
    }

    public Dictionary<SiMon_Classes.LocalisationType, LocalisationHelper> AvailableLocalisations { get; }

    private static Dictionary<SiMon_Classes.LocalisationType, LocalisationHelper> CreateLocalisations()
    {
        return new Dictionary<LocalisationType, LocalisationHelper>
        {
            { LocalisationType.English, new LocalisationHelper("English", "en-US", LocalisationType.English, isDefaultLocalization: true) },
            { LocalisationType.German, new LocalisationHelper("Deutsch/German", "de-DE", LocalisationType.German, isDefaultLocalization: false) },
        };
    }

    public LocalisationHelper? MatchLocalisationString(string key)
    {
        // The comparison is exact and case-sensitive; with no match, FirstOrDefault yields an
        // empty pair, so the result is null.
        return AvailableLocalisations.FirstOrDefault(x => string.Equals(x.Key.GetEnumDescription(), key)).Value;
    }

    public async Task<CultureInfo> GetStoredCultureInfo()
    {
        LocalisationHelper helper = await GetStoredLocalisationHelper();
        return helper.CreateCultureInfo();
    }

    public async Task<LocalisationHelper> GetStoredLocalisationHelper()
    {
        var storageService = this._LocalStorageService;
        string settingKey = "Localisation";
        string defaultValue = this.GetDefaultLocalisation().GetEnumDescription();
        string resultValue = await storageService.GetStoredStringSetting(settingKey, defaultValue);

        // The null-forgiving operator relies on the stored text matching a table entry; when it
        // does not, MatchLocalisationString returns null.
        return MatchLocalisationString(resultValue)!;
    }

    public async Task<LocalisationType> GetStoredLocalisationType()
    {
        LocalisationHelper helper = await GetStoredLocalisationHelper();
        return helper.LocalisationType;
    }

    public async Task<string> GetStoredLocalisationIdentifier()
    {
        LocalisationHelper helper = await GetStoredLocalisationHelper();
        return helper.LocalisationIdentifier;
    }

    public CultureInfo GetDefaultCultureInfo()
    {
        var helper = GetDefaultLocalisationHelper();
        return helper.CreateCultureInfo();
    }

    public LocalisationType GetDefaultLocalisation()
    {
        return LocalisationType.English;
    }

    public LocalisationHelper GetDefaultLocalisationHelper()
    {
        return AvailableLocalisations[LocalisationType.English];
    }

    public string GetDefaultLocalisationIdentifier()
    {
        // Built from the enum description, whereas GetStoredLocalisationIdentifier returns the
        // helper's LocalisationIdentifier.
        return this.GetDefaultLocalisation().GetEnumDescription();
    }
}
