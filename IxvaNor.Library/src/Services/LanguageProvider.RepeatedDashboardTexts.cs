/*
 * Switches the language of the dashboard texts at run time. A language key or a culture becomes
 * the resource culture and the current culture, and then every resource string is copied by
 * reflection into the matching observable property on the shared Instance, so bound views pick up
 * the new text through change notifications. The culture must be set before the properties are
 * reloaded, because the reload reads the current culture.
 */
using System.Globalization;
using System.Resources;
using System.Text;
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Languages.ValueViewer;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services;

public partial class LanguageProvider : ObservableObject, ILanguageProvider
{
    /// <summary>
    /// Set by ResetProperties to the current culture's IETF tag, for example "de-DE" after
    /// switching to German.
    /// </summary>
    [ObservableProperty] private string currentLanguage;
    /// <summary>
    /// The toolkit turns each field into a public property with the first letter upper-cased, for
    /// example VVabsoluteDate. ResetProperties only fills properties whose names equal a resource
    /// key, so a property with no matching key stays null despite the null! initializer.
    /// </summary>
    [ObservableProperty] private string vVabsoluteDate = null!;
    [ObservableProperty] private string vVaddAll = null!;
    [ObservableProperty] private string vVaddRemaining = null!;
    [ObservableProperty] private string vVapply = null!;
    [ObservableProperty] private string vVaggregation01 = null!;
    [ObservableProperty] private string vVaggregation02 = null!;
    [ObservableProperty] private string vVcancel = null!;
    [ObservableProperty] private string vVchange = null!;
    [ObservableProperty] private string vVclearCache = null!;
    [ObservableProperty] private string vVchangePosition = null!;
    [ObservableProperty] private string vVchartType01 = null!;
    [ObservableProperty] private string vVchartType02 = null!;
    [ObservableProperty] private string vVchartType03 = null!;
    [ObservableProperty] private string vVchartType04 = null!;
    [ObservableProperty] private string vVchartType10 = null!;
    [ObservableProperty] private string vVchartType11 = null!;
    [ObservableProperty] private string vVdash00 = null!;
    [ObservableProperty] private string vVdash01 = null!;
    [ObservableProperty] private string vVdash02 = null!;
    [ObservableProperty] private string vVdash03 = null!;
    [ObservableProperty] private string vVdash04 = null!;
    [ObservableProperty] private string vVdash05 = null!;
    [ObservableProperty] private string vVdash06 = null!;
    [ObservableProperty] private string vVdash07 = null!;
    [ObservableProperty] private string vVdash08 = null!;
    [ObservableProperty] private string vVdash09 = null!;
    [ObservableProperty] private string vVdash10 = null!;
    [ObservableProperty] private string vVcsv = null!;
    [ObservableProperty] private string vVfetchingSetting = null!;
    [ObservableProperty] private string vVformula = null!;
    [ObservableProperty] private string vVformulaCreator = null!;
    [ObservableProperty] private string vVformulaError = null!;
    
    /// <summary>
    /// Both explicit interface members forward to the static methods, so interface callers get the
    /// same behaviour.
    /// </summary>
    void ILanguageProvider.ChangeLanguage(string langKey)
    {
        ChangeLanguage(langKey);
    }

    void ILanguageProvider.ChangeLanguage(CultureInfo cultureInfo)
    {
        ChangeLanguage(cultureInfo);
    }


    /// <summary>
    /// Any key other than the four listed, for example "fr" or null, falls to the default branch
    /// and sets English.
    /// </summary>
    public static void ChangeLanguage(string langKey)
    {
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
        // This changes only the current thread's culture, and ResetProperties reads it next.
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
        // With tryParents, a culture such as "de-DE" that has no set of its own falls back to "de"
        // and then to the neutral resources. When no set is found, the properties keep their old
        // texts even though CurrentLanguage has already changed.
        var resourceSet = resourceManager.GetResourceSet(CultureInfo.CurrentCulture, createIfNotExists: true, tryParents: true);
        if (resourceSet is null) return;
        foreach (System.Collections.DictionaryEntry entry in resourceSet)
        {
            var property = entry.Key.ToString();
            if (property is not null)
            {
                // GetProperty matches public properties case-sensitively, so a key with no
                // property of the same name is skipped through the null-conditional call.
                var propertyInfo = Instance.GetType().GetProperty(property);
                // The value comes from the resource class's own manager, which applies the same
                // parent-culture fallback, rather than from entry.Value.
                propertyInfo?.SetValue(Instance, ValueViewerResources.ResourceManager.GetString(property, CultureInfo.CurrentCulture));
            }
        }
    }
}
