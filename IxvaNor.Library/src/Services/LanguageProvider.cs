/*
 * Builds a set of observable user-interface texts, each read once from ValueViewerResources for
 * the calling thread's current culture while the object is being constructed. The CommunityToolkit
 * source generator turns every private field marked [ObservableProperty] into a public property
 * named without the leading underscore. Each generated setter raises PropertyChanging and
 * PropertyChanged, so views bound to a property refresh when a new text is assigned. C# runs field
 * initializers in declaration order before the constructor body, so every text and CurrentLanguage
 * is already set when the constructor stores the object in Instance and calls ResetProperties. A
 * key that no culture in the fallback chain contains yields an empty string rather than null.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.Globalization;
using SiMon_Languages.ValueViewer;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services
{
    public partial class LanguageProvider : ObservableObject, ILanguageProvider
    {

        /// <summary>
        /// CurrentLanguage starts as the IETF tag of the thread's culture at construction, for
        /// example "de-DE" or "en-US". It is stored apart from the culture each text below was
        /// looked up with, although both come from CultureInfo.CurrentCulture read at almost the
        /// same moment. Assigning a new tag through the generated property raises notifications and
        /// runs the generated partial hooks OnCurrentLanguageChanging and OnCurrentLanguageChanged.
        /// Nothing in these initializers rereads the texts afterwards.
        /// </summary>
        [ObservableProperty]
        private string _CurrentLanguage = CultureInfo.CurrentCulture.IetfLanguageTag;
        /// <summary>
        /// Every text field follows one pattern. The key passed to GetString equals the field name
        /// without its underscore, which is also the generated property's name, so
        /// "_VVabsoluteDate" is looked up as "VVabsoluteDate" and exposed as VVabsoluteDate.
        /// Renaming only one side still compiles. The lookup then finds nothing and the property
        /// holds "".
        /// </summary>
        [ObservableProperty]
        private string _VVabsoluteDate = ValueViewerResources.ResourceManager.GetString("VVabsoluteDate", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// GetString(name, culture) searches the culture's fallback chain and returns the first
        /// match. For a thread culture of de-AT it tries de-AT, then de, then the neutral
        /// resources. Only a key absent at every level returns null, and the ?? "" replaces that
        /// null so the non-nullable property never holds null.
        /// </summary>
        [ObservableProperty]
        private string _VVaddAll = ValueViewerResources.ResourceManager.GetString("VVaddAll", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// CultureInfo.CurrentCulture belongs to the calling thread, so two objects created on
        /// threads with different cultures load different texts. Passing the culture explicitly
        /// means CurrentUICulture is not used here. ResourceManager would fall back to
        /// CurrentUICulture only if this argument were null.
        /// </summary>
        [ObservableProperty]
        private string _VVaddRemaining = ValueViewerResources.ResourceManager.GetString("VVaddRemaining", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// A missing key is handled quietly. But if the neutral resources themselves cannot be
        /// located, GetString throws MissingManifestResourceException. That exception leaves this
        /// initializer and propagates out of the constructor, so no object is created.
        /// </summary>
        [ObservableProperty]
        private string _VVapply = ValueViewerResources.ResourceManager.GetString("VVapply", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// There are 180 text initializers, each a separate lookup. ResourceManager keeps the
        /// resource set it loaded for a culture, so only the first lookup per culture loads
        /// resources and the remaining ones are served from memory.
        /// </summary>
        [ObservableProperty]
        private string _VVaggregation01 = ValueViewerResources.ResourceManager.GetString("VVaggregation01", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// Numbered keys such as VVaggregation01 and VVaggregation02 are independent entries, and
        /// nothing loops over the numbers. A third one needs a new field here with a matching key
        /// literal and an entry in the resources. With only the field, VVaggregation03 would hold
        /// "".
        /// </summary>
        [ObservableProperty]
        private string _VVaggregation02 = ValueViewerResources.ResourceManager.GetString("VVaggregation02", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The generated setter compares the old and new value with the default string comparer
        /// before notifying. Assigning the same VVcancel text again raises nothing. Replacing it
        /// with "" does notify and empties any bound label.
        /// </summary>
        [ObservableProperty]
        private string _VVcancel = ValueViewerResources.ResourceManager.GetString("VVcancel", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchange = ValueViewerResources.ResourceManager.GetString("VVchange", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// Code in this class that changes a text must assign the generated property, for example
        /// VVclearCache. Writing _VVclearCache directly skips PropertyChanging and PropertyChanged,
        /// so bound views keep showing the old text.
        /// </summary>
        [ObservableProperty]
        private string _VVclearCache = ValueViewerResources.ResourceManager.GetString("VVclearCache", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchangePosition = ValueViewerResources.ResourceManager.GetString("VVchangePosition", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// Each key in this series is written out literally. The numbers 05 to 09 are therefore
        /// never requested, and the series continues at VVchartType10 without any dependency on the
        /// missing numbers.
        /// </summary>
        [ObservableProperty]
        private string _VVchartType01 = ValueViewerResources.ResourceManager.GetString("VVchartType01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchartType02 = ValueViewerResources.ResourceManager.GetString("VVchartType02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchartType03 = ValueViewerResources.ResourceManager.GetString("VVchartType03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchartType04 = ValueViewerResources.ResourceManager.GetString("VVchartType04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchartType10 = ValueViewerResources.ResourceManager.GetString("VVchartType10", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVchartType11 = ValueViewerResources.ResourceManager.GetString("VVchartType11", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The dash series runs from 00 to 10, which is eleven lookups. The leading zeros belong to
        /// the key strings, so the lookup for "VVdash00" matches only a resource entry spelled
        /// exactly that way. "VVdash0" would return null and give "".
        /// </summary>
        [ObservableProperty]
        private string _VVdash00 = ValueViewerResources.ResourceManager.GetString("VVdash00", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash01 = ValueViewerResources.ResourceManager.GetString("VVdash01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash02 = ValueViewerResources.ResourceManager.GetString("VVdash02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash03 = ValueViewerResources.ResourceManager.GetString("VVdash03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash04 = ValueViewerResources.ResourceManager.GetString("VVdash04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash05 = ValueViewerResources.ResourceManager.GetString("VVdash05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash06 = ValueViewerResources.ResourceManager.GetString("VVdash06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash07 = ValueViewerResources.ResourceManager.GetString("VVdash07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash08 = ValueViewerResources.ResourceManager.GetString("VVdash08", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdash09 = ValueViewerResources.ResourceManager.GetString("VVdash09", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// C# forbids an instance field initializer from reading another instance field. These
        /// lookups therefore cannot depend on one another, and their position in the file only
        /// decides the order in which they run.
        /// </summary>
        [ObservableProperty]
        private string _VVdash10 = ValueViewerResources.ResourceManager.GetString("VVdash10", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVcsv = ValueViewerResources.ResourceManager.GetString("VVcsv", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The field name carries the capitalisation that the generated property exposes, here
        /// VVfetchingSetting. Bindings that refer to the property by name must use that exact
        /// spelling.
        /// </summary>
        [ObservableProperty]
        private string _VVfetchingSetting = ValueViewerResources.ResourceManager.GetString("VVfetchingSetting", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVformula = ValueViewerResources.ResourceManager.GetString("VVformula", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVformulaCreator = ValueViewerResources.ResourceManager.GetString("VVformulaCreator", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVformulaError is looked up the same way as every other text. If the current culture and
        /// its parents lack the key, the property is "", not a placeholder or the key itself.
        /// </summary>
        [ObservableProperty]
        private string _VVformulaError = ValueViewerResources.ResourceManager.GetString("VVformulaError", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVfrom = ValueViewerResources.ResourceManager.GetString("VVfrom", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVedit = ValueViewerResources.ResourceManager.GetString("VVedit", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVeditname differs from VVedit only by its suffix. Each name is a distinct key, and a
        /// lookup never matches a key that merely shares a prefix.
        /// </summary>
        [ObservableProperty]
        private string _VVeditname = ValueViewerResources.ResourceManager.GetString("VVeditname", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVexecute = ValueViewerResources.ResourceManager.GetString("VVexecute", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVto = ValueViewerResources.ResourceManager.GetString("VVto", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The sync series 01 to 09 makes nine separate lookups. Adding VVsync10 needs a field
        /// named _VVsync10 with the key "VVsync10" so that the generated property, the key and the
        /// resource entry agree.
        /// </summary>
        [ObservableProperty]
        private string _VVsync01 = ValueViewerResources.ResourceManager.GetString("VVsync01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync02 = ValueViewerResources.ResourceManager.GetString("VVsync02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync03 = ValueViewerResources.ResourceManager.GetString("VVsync03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync04 = ValueViewerResources.ResourceManager.GetString("VVsync04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync05 = ValueViewerResources.ResourceManager.GetString("VVsync05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync06 = ValueViewerResources.ResourceManager.GetString("VVsync06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync07 = ValueViewerResources.ResourceManager.GetString("VVsync07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync08 = ValueViewerResources.ResourceManager.GetString("VVsync08", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsync09 = ValueViewerResources.ResourceManager.GetString("VVsync09", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVswapMenuSide = ValueViewerResources.ResourceManager.GetString("VVswapMenuSide", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdatarow = ValueViewerResources.ResourceManager.GetString("VVdatarow", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The delete series is 01 to 07. If one entry is translated for a specific culture and the
        /// others are not, each falls back on its own. Mixed results within one series are
        /// therefore possible.
        /// </summary>
        [ObservableProperty]
        private string _VVdelete01 = ValueViewerResources.ResourceManager.GetString("VVdelete01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete02 = ValueViewerResources.ResourceManager.GetString("VVdelete02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete03 = ValueViewerResources.ResourceManager.GetString("VVdelete03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete04 = ValueViewerResources.ResourceManager.GetString("VVdelete04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete05 = ValueViewerResources.ResourceManager.GetString("VVdelete05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete06 = ValueViewerResources.ResourceManager.GetString("VVdelete06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdelete07 = ValueViewerResources.ResourceManager.GetString("VVdelete07", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVfile01 is the only member of its series here. The "01" is part of the key string and
        /// has no meaning to the lookup itself.
        /// </summary>
        [ObservableProperty]
        private string _VVfile01 = ValueViewerResources.ResourceManager.GetString("VVfile01", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVadd01 to VVadd12 make twelve lookups. With a thread culture of fr-CA and resources
        /// only for fr and neutral, each of them resolves from fr where present and from neutral
        /// otherwise.
        /// </summary>
        [ObservableProperty]
        private string _VVadd01 = ValueViewerResources.ResourceManager.GetString("VVadd01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd02 = ValueViewerResources.ResourceManager.GetString("VVadd02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd03 = ValueViewerResources.ResourceManager.GetString("VVadd03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd04 = ValueViewerResources.ResourceManager.GetString("VVadd04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd05 = ValueViewerResources.ResourceManager.GetString("VVadd05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd06 = ValueViewerResources.ResourceManager.GetString("VVadd06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd07 = ValueViewerResources.ResourceManager.GetString("VVadd07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd08 = ValueViewerResources.ResourceManager.GetString("VVadd08", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd09 = ValueViewerResources.ResourceManager.GetString("VVadd09", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd10 = ValueViewerResources.ResourceManager.GetString("VVadd10", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd11 = ValueViewerResources.ResourceManager.GetString("VVadd11", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVadd12 = ValueViewerResources.ResourceManager.GetString("VVadd12", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The layout series 01 to 13 is looked up in order during construction. A failing lookup
        /// here would throw before the later fields and the constructor body ran, as described for
        /// MissingManifestResourceException.
        /// </summary>
        [ObservableProperty]
        private string _VVlayout01 = ValueViewerResources.ResourceManager.GetString("VVlayout01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout02 = ValueViewerResources.ResourceManager.GetString("VVlayout02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout03 = ValueViewerResources.ResourceManager.GetString("VVlayout03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout04 = ValueViewerResources.ResourceManager.GetString("VVlayout04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout05 = ValueViewerResources.ResourceManager.GetString("VVlayout05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout06 = ValueViewerResources.ResourceManager.GetString("VVlayout06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout07 = ValueViewerResources.ResourceManager.GetString("VVlayout07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout08 = ValueViewerResources.ResourceManager.GetString("VVlayout08", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout09 = ValueViewerResources.ResourceManager.GetString("VVlayout09", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout10 = ValueViewerResources.ResourceManager.GetString("VVlayout10", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout11 = ValueViewerResources.ResourceManager.GetString("VVlayout11", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout12 = ValueViewerResources.ResourceManager.GetString("VVlayout12", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlayout13 = ValueViewerResources.ResourceManager.GetString("VVlayout13", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// A generated property such as VVonlyHistory gets the same notifying setter as every other
        /// field. Its text can therefore be replaced at run time and bound views update without any
        /// further code.
        /// </summary>
        [ObservableProperty]
        private string _VVonlyHistory = ValueViewerResources.ResourceManager.GetString("VVonlyHistory", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVproperties = ValueViewerResources.ResourceManager.GetString("VVproperties", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVpopout = ValueViewerResources.ResourceManager.GetString("VVpopout", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVconfirm = ValueViewerResources.ResourceManager.GetString("VVconfirm", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The config series 01 to 05 and the following dklist series 01 to 07 follow the same
        /// literal-key rule. A typo in any one key string affects only that single property.
        /// </summary>
        [ObservableProperty]
        private string _VVconfig01 = ValueViewerResources.ResourceManager.GetString("VVconfig01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVconfig02 = ValueViewerResources.ResourceManager.GetString("VVconfig02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVconfig03 = ValueViewerResources.ResourceManager.GetString("VVconfig03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVconfig04 = ValueViewerResources.ResourceManager.GetString("VVconfig04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVconfig05 = ValueViewerResources.ResourceManager.GetString("VVconfig05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist01 = ValueViewerResources.ResourceManager.GetString("VVdklist01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist02 = ValueViewerResources.ResourceManager.GetString("VVdklist02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist03 = ValueViewerResources.ResourceManager.GetString("VVdklist03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist04 = ValueViewerResources.ResourceManager.GetString("VVdklist04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist05 = ValueViewerResources.ResourceManager.GetString("VVdklist05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist06 = ValueViewerResources.ResourceManager.GetString("VVdklist06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdklist07 = ValueViewerResources.ResourceManager.GetString("VVdklist07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVreset = ValueViewerResources.ResourceManager.GetString("VVreset", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVregen01 is separated in the file from VVregen02 to VVregen04. Since each key is a
        /// literal, the spacing changes nothing, but searching for a series should use the key
        /// names rather than neighbouring lines.
        /// </summary>
        [ObservableProperty]
        private string _VVregen01 = ValueViewerResources.ResourceManager.GetString("VVregen01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVremove = ValueViewerResources.ResourceManager.GetString("VVremove", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVrelativeDate = ValueViewerResources.ResourceManager.GetString("VVrelativeDate", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVregen02 = ValueViewerResources.ResourceManager.GetString("VVregen02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVregen03 = ValueViewerResources.ResourceManager.GetString("VVregen03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVregen04 = ValueViewerResources.ResourceManager.GetString("VVregen04", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The dialogs series 01 to 05 and the tour series 01 to 03 are plain texts. Any formatting
        /// placeholders they might contain are not filled in here, because GetString returns the
        /// stored string unchanged.
        /// </summary>
        [ObservableProperty]
        private string _VVdialogs01 = ValueViewerResources.ResourceManager.GetString("VVdialogs01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdialogs02 = ValueViewerResources.ResourceManager.GetString("VVdialogs02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdialogs03 = ValueViewerResources.ResourceManager.GetString("VVdialogs03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdialogs04 = ValueViewerResources.ResourceManager.GetString("VVdialogs04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdialogs05 = ValueViewerResources.ResourceManager.GetString("VVdialogs05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtour01 = ValueViewerResources.ResourceManager.GetString("VVtour01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtour02 = ValueViewerResources.ResourceManager.GetString("VVtour02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtour03 = ValueViewerResources.ResourceManager.GetString("VVtour03", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVtitle01 and VVtitle02 are read once, so a title shown before a culture change keeps
        /// the creation-time text. It changes only when its property is assigned again.
        /// </summary>
        [ObservableProperty]
        private string _VVtitle01 = ValueViewerResources.ResourceManager.GetString("VVtitle01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtitle02 = ValueViewerResources.ResourceManager.GetString("VVtitle02", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVhideLegend and VVshowLegend are separate keys with separate properties. Showing one or
        /// the other is decided by whoever binds them, not in this class.
        /// </summary>
        [ObservableProperty]
        private string _VVhideLegend = ValueViewerResources.ResourceManager.GetString("VVhideLegend", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVshowLegend = ValueViewerResources.ResourceManager.GetString("VVshowLegend", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVmenuClear = ValueViewerResources.ResourceManager.GetString("VVmenuClear", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVunlockAxis = ValueViewerResources.ResourceManager.GetString("VVunlockAxis", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtoggleStyle = ValueViewerResources.ResourceManager.GetString("VVtoggleStyle", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The three snap texts are independent lookups. A missing one shows as "" while the others
        /// still show their text.
        /// </summary>
        [ObservableProperty]
        private string _VVsnapTop = ValueViewerResources.ResourceManager.GetString("VVsnapTop", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsnapAver = ValueViewerResources.ResourceManager.GetString("VVsnapAver", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsnapBot = ValueViewerResources.ResourceManager.GetString("VVsnapBot", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVresults = ValueViewerResources.ResourceManager.GetString("VVresults", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVrequestingData = ValueViewerResources.ResourceManager.GetString("VVrequestingData", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVexampleData = ValueViewerResources.ResourceManager.GetString("VVexampleData", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsettings = ValueViewerResources.ResourceManager.GetString("VVsettings", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVhelp = ValueViewerResources.ResourceManager.GetString("VVhelp", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVclose = ValueViewerResources.ResourceManager.GetString("VVclose", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVmin = ValueViewerResources.ResourceManager.GetString("VVmin", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVmax = ValueViewerResources.ResourceManager.GetString("VVmax", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlogout = ValueViewerResources.ResourceManager.GetString("VVlogout", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The date series covers 01 to 24, which is 24 fields, the largest numbered series here.
        /// Extending it to 25 needs both a field with the key "VVdate25" and a resource entry. With
        /// the field alone the property is "".
        /// </summary>
        [ObservableProperty]
        private string _VVdate01 = ValueViewerResources.ResourceManager.GetString("VVdate01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate02 = ValueViewerResources.ResourceManager.GetString("VVdate02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate03 = ValueViewerResources.ResourceManager.GetString("VVdate03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate04 = ValueViewerResources.ResourceManager.GetString("VVdate04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate05 = ValueViewerResources.ResourceManager.GetString("VVdate05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate06 = ValueViewerResources.ResourceManager.GetString("VVdate06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate07 = ValueViewerResources.ResourceManager.GetString("VVdate07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate08 = ValueViewerResources.ResourceManager.GetString("VVdate08", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate09 = ValueViewerResources.ResourceManager.GetString("VVdate09", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate10 = ValueViewerResources.ResourceManager.GetString("VVdate10", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate11 = ValueViewerResources.ResourceManager.GetString("VVdate11", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate12 = ValueViewerResources.ResourceManager.GetString("VVdate12", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate13 = ValueViewerResources.ResourceManager.GetString("VVdate13", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate14 = ValueViewerResources.ResourceManager.GetString("VVdate14", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate15 = ValueViewerResources.ResourceManager.GetString("VVdate15", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate16 = ValueViewerResources.ResourceManager.GetString("VVdate16", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate17 = ValueViewerResources.ResourceManager.GetString("VVdate17", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate18 = ValueViewerResources.ResourceManager.GetString("VVdate18", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate19 = ValueViewerResources.ResourceManager.GetString("VVdate19", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate20 = ValueViewerResources.ResourceManager.GetString("VVdate20", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate21 = ValueViewerResources.ResourceManager.GetString("VVdate21", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate22 = ValueViewerResources.ResourceManager.GetString("VVdate22", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate23 = ValueViewerResources.ResourceManager.GetString("VVdate23", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdate24 = ValueViewerResources.ResourceManager.GetString("VVdate24", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdata = ValueViewerResources.ResourceManager.GetString("VVdata", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlineY = ValueViewerResources.ResourceManager.GetString("VVlineY", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVmatchOnlyValues = ValueViewerResources.ResourceManager.GetString("VVmatchOnlyValues", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// The timespan series 01 to 04 and the times series 01 to 07 that follows are separate key
        /// families. A change to one does not affect the other even though their names share a
        /// prefix.
        /// </summary>
        [ObservableProperty]
        private string _VVtimespan01 = ValueViewerResources.ResourceManager.GetString("VVtimespan01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimespan02 = ValueViewerResources.ResourceManager.GetString("VVtimespan02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimespan03 = ValueViewerResources.ResourceManager.GetString("VVtimespan03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimespan04 = ValueViewerResources.ResourceManager.GetString("VVtimespan04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes01 = ValueViewerResources.ResourceManager.GetString("VVtimes01", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes02 = ValueViewerResources.ResourceManager.GetString("VVtimes02", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes03 = ValueViewerResources.ResourceManager.GetString("VVtimes03", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes04 = ValueViewerResources.ResourceManager.GetString("VVtimes04", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes05 = ValueViewerResources.ResourceManager.GetString("VVtimes05", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes06 = ValueViewerResources.ResourceManager.GetString("VVtimes06", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtimes07 = ValueViewerResources.ResourceManager.GetString("VVtimes07", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVuserSelection = ValueViewerResources.ResourceManager.GetString("VVuserSelection", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVperformance = ValueViewerResources.ResourceManager.GetString("VVperformance", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVtype = ValueViewerResources.ResourceManager.GetString("VVtype", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// VVcurrVal and VVlastUpdate are single-key texts. As with every field, the generated
        /// property name is the field name minus the underscore: VVcurrVal, VVlastUpdate.
        /// </summary>
        [ObservableProperty]
        private string _VVcurrVal = ValueViewerResources.ResourceManager.GetString("VVcurrVal", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVlastUpdate = ValueViewerResources.ResourceManager.GetString("VVlastUpdate", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVunit = ValueViewerResources.ResourceManager.GetString("VVunit", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVhistory = ValueViewerResources.ResourceManager.GetString("VVhistory", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVdescription = ValueViewerResources.ResourceManager.GetString("VVdescription", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsave = ValueViewerResources.ResourceManager.GetString("VVsave", CultureInfo.CurrentCulture) ?? "";
        [ObservableProperty]
        private string _VVsaveFormulas = ValueViewerResources.ResourceManager.GetString("VVsaveFormulas", CultureInfo.CurrentCulture) ?? "";
        /// <summary>
        /// This is the last initializer. After it, all 180 text fields and CurrentLanguage hold
        /// values, and execution continues with the constructor body.
        /// </summary>
        [ObservableProperty]
        private string _VVshowInfoNotification = ValueViewerResources.ResourceManager.GetString("VVshowInfoNotification", CultureInfo.CurrentCulture) ?? "";

        /// <summary>
        /// When the body starts, every generated property already holds the text found for the
        /// thread culture at creation, so the two statements below operate on a fully filled
        /// object.
        /// </summary>
        public LanguageProvider()
        {
            // Instance is assigned before ResetProperties runs. Any code reached from
            // ResetProperties that reads Instance therefore gets this object.
            Instance = this;
            // ResetProperties is the last step, after both the field initializers and the Instance
            // assignment. If it throws, the constructor fails, but Instance has already been set
            // to this object.
            ResetProperties();

        }

    }
}
