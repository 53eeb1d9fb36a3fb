/*
 * Declares text fields on the language provider that each start as "layout" until something
 * assigns them. The MVVM Toolkit source generator turns every field into a public property that
 * raises PropertyChanged when set, so bound UI picks up replaced text. The class must stay partial
 * for the generated members to join it.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Languages;
using IxvaNor.DataModel;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services;

public partial class LanguageProvider : ObservableObject, ILanguageProvider {
    /// <summary>
    /// The generated property name drops the leading underscore, so this becomes VVlayout01.
    /// Renaming a field renames its property and breaks anything bound to the old name.
    /// </summary>
    [ObservableProperty] private string _VVlayout01 = "layout";
    [ObservableProperty] private string _VVlayout02 = "layout";
    [ObservableProperty] private string _VVlayout03 = "layout";
    [ObservableProperty] private string _VVlayout04 = "layout";
    [ObservableProperty] private string _VVlayout05 = "layout";
    [ObservableProperty] private string _VVlayout06 = "layout";
    [ObservableProperty] private string _VVlayout07 = "layout";
    [ObservableProperty] private string _VVlayout08 = "layout";
    [ObservableProperty] private string _VVlayout09 = "layout";
    [ObservableProperty] private string _VVlayout10 = "layout";
    [ObservableProperty] private string _VVlayout11 = "layout";
    [ObservableProperty] private string _VVlayout12 = "layout";
    [ObservableProperty] private string _VVlayout13 = "layout";

    /// <summary>
    /// Single fields like this one get their own property in the same way as the numbered groups.
    /// </summary>
    [ObservableProperty] private string _VVonlyHistory = "layout";

    [ObservableProperty] private string _VVproperties = "layout";

    [ObservableProperty] private string _VVpopout = "layout";

    [ObservableProperty] private string _VVconfirm = "layout";

    /// <summary>
    /// The generated setter returns without notifying when the new string equals the current one.
    /// </summary>
    [ObservableProperty] private string _VVconfig01 = "layout";
    [ObservableProperty] private string _VVconfig02 = "layout";
    [ObservableProperty] private string _VVconfig03 = "layout";
    [ObservableProperty] private string _VVconfig04 = "layout";
    [ObservableProperty] private string _VVconfig05 = "layout";
    [ObservableProperty] private string _VVdklist01 = "layout";
    [ObservableProperty] private string _VVdklist02 = "layout";
    [ObservableProperty] private string _VVdklist03 = "layout";
    [ObservableProperty] private string _VVdklist04 = "layout";
    [ObservableProperty] private string _VVdklist05 = "layout";
    [ObservableProperty] private string _VVdklist06 = "layout";
    [ObservableProperty] private string _VVdklist07 = "layout";
    [ObservableProperty] private string _VVreset = "layout";

    [ObservableProperty] private string _VVregen01 = "layout";

    [ObservableProperty] private string _VVremove = "layout";

    [ObservableProperty] private string _VVrelativeDate = "layout";

    /// <summary>
    /// These continue the regen numbering from the field above, even though other fields sit
    /// between them.
    /// </summary>
    [ObservableProperty] private string _VVregen02 = "layout";
    [ObservableProperty] private string _VVregen03 = "layout";
}
