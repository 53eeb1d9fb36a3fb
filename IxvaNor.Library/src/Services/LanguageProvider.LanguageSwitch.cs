/*
 * Switches the app's language and refreshes the localized strings on the shared Instance. A
 * language key maps to a culture, which is applied to ValueViewerResources and CurrentCulture.
 * ResetProperties then copies each resource string into the Instance property named after its key.
 * Interface calls forward to the static methods, so every path updates Instance.
 */
namespace IxvaNor.Library.Services;

using IxvaNor.Library.Interfaces;

using CommunityToolkit.Mvvm.ComponentModel;
using System.Globalization;
using System.Resources;
using SiMon_Languages.ValueViewer;

public partial class LanguageProvider : ObservableObject, ILanguageProvider {
    public static LanguageProvider Instance { get; set; } = new LanguageProvider();

    void ILanguageProvider.ChangeLanguage(string langKey)
    {
        ChangeLanguage(langKey);
    }

    void ILanguageProvider.ChangeLanguage(CultureInfo cultureInfo)
    {
        ChangeLanguage(cultureInfo);
    }


    public static void ChangeLanguage(string langKey)
    {
        // Keys match exactly and case-sensitively, and any other key, null included, falls back to
        // en-US, so "fr" or "EN" gives English.
        switch (langKey)
        {
            case "en":
            case "en-US":
            {
                SetEnglish();
                break;
            }

            case "de":
            case "de-DE":
            {
                SetGerman();
                break;
            }

            default:
            {
                SetEnglish();
                break;
            }
        }
    }

    public static void ChangeLanguage(CultureInfo cultureInfo)
    {
        ValueViewerResources.Culture = cultureInfo;
        // This must come before ResetProperties, which reads CurrentCulture for both the language
        // tag and the resource lookup.
        CultureInfo.CurrentCulture = cultureInfo;
        ResetProperties();
    }

    private static void SetEnglish()
    {
        var cultureInfo = new CultureInfo("en-US");
        ChangeLanguage(cultureInfo);
    }

    private static void SetGerman()
    {
        var cultureInfo = new CultureInfo("de-DE");
        ChangeLanguage(cultureInfo);
    }

    private static void ResetProperties()
    {
        Instance.CurrentLanguage = CultureInfo.CurrentCulture.IetfLanguageTag;
        var resourceManager = new ResourceManager(typeof(ValueViewerResources));
        // With tryParents, a culture that has no resource set of its own falls back to a parent
        // culture's set.
        var resourceSet = resourceManager.GetResourceSet(CultureInfo.CurrentCulture, createIfNotExists: true, tryParents: true);
        if (resourceSet is null) return;
        foreach (System.Collections.DictionaryEntry entry in resourceSet)
        {
            var property = entry.Key.ToString();
            if (property is not null)
            {
                // Keys with no matching public property are skipped.
                var propertyInfo = Instance.GetType().GetProperty(property);
                propertyInfo?.SetValue(Instance, ValueViewerResources.ResourceManager.GetString(property, CultureInfo.CurrentCulture));
            }
        }
    }
}
