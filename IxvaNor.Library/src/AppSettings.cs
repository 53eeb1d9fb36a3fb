/*
 * Holds process-wide settings in static properties that any code can read or write, each with its
 * default set when the type is first used. ChangeLanguage stores the chosen language and pushes a
 * matching culture into the current culture, the value-viewer resources and the language provider,
 * so formatting and resource lookups follow it. SetIsUserAdminSetting derives the admin flag from
 * a profile's login name.
 */
using System.Globalization;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using SiMon_Classes;
using SiMon_Languages.ValueViewer;

namespace IxvaNor.Library;

public static class AppSettings
{
    public static bool HideFeatureTourOnStartup { get; set; } = false;

    public static bool DataListIsLeft { get; set; } = true;

    public static bool ShowInfoNotifications { get; set; } = true;

    public static AppLanguage Language { get; set; } = AppLanguage.English;

    public static string FormulaTemplatesJson { get; set; } = "";
    public static int MaximumValuesPerFetch { get; set; } = ValueViewerDefaults.MaximumValuesPerFetch;

    public static bool InterpolateMeterCalculationData { get; set; } = true;

    public static bool IsAdminUser { get; set; } = false;

    public static void ChangeLanguage(AppLanguage newLanguage)
    {
        Language = newLanguage;
        // en-US is the fallback for every language except Deutsch.
        var ci = new CultureInfo("en-US");
        switch (Language)
        {
            case AppLanguage.Deutsch:
                ci = new CultureInfo("de-DE");
                break;
        }
        CultureInfo.CurrentCulture = ci;
        CultureInfo.CurrentUICulture = ci;
        ValueViewerResources.Culture = ci;
        LanguageProvider.ChangeLanguage(ci);
    }

    public static void SetIsUserAdminSetting(clsUserProfile userProfile)
    {
        // Only the two exact, case-sensitive names give true; any other name, including "xnet" or
        // a null login name, falls to the discard and gives false.
        IsAdminUser = userProfile.LoginName switch
        {
            "xNet" or "xNetAdmin" => true,
            _ => false
        };
    }
}
