using System.Globalization;
using SiMon_Classes;

namespace SiMon_Common.Models;

/// <summary>
/// One selectable language: its display name, culture code and localisation type.
/// </summary>
public class LocalisationHelper
{
    public string Name { get; }
    public string CultureCode { get; }
    public LocalisationType LocalisationType { get; }
    public bool IsDefaultLocalization { get; }

    /// <summary>
    /// The value stored under the "Localisation" setting: the description of the localisation type.
    /// </summary>
    public string LocalisationIdentifier => LocalisationType.GetEnumDescription();

    public LocalisationHelper(string name, string cultureCode, LocalisationType type, bool isDefaultLocalization)
    {
        Name = name;
        CultureCode = cultureCode;
        LocalisationType = type;
        IsDefaultLocalization = isDefaultLocalization;
    }

    public CultureInfo CreateCultureInfo() => new CultureInfo(CultureCode);
}
