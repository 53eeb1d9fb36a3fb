namespace IxvaNor.Library.Services;

using IxvaNor.Library.Interfaces;

using CommunityToolkit.Mvvm.ComponentModel;
using static SiMon_Languages.LanguageResources;

public partial class LanguageProvider : ObservableObject, ILanguageProvider {
    /// <summary>
    /// Shared instance with a public setter; code holding the old reference keeps it after
    /// replacement.
    /// </summary>
    public static LanguageProvider Instance { get; set; } = new LanguageProvider();
}
