/*
 * Declares string properties on LanguageProvider whose bodies the CommunityToolkit.Mvvm source
 * generator supplies from the [ObservableProperty] attribute. Each generated setter stores the new
 * value and raises ObservableObject's PropertyChanging and PropertyChanged events. Anything bound
 * to one of these property names therefore sees a new value as soon as it is assigned.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services;
public partial class LanguageProvider : ObservableObject, ILanguageProvider
{
    /// <summary>
    /// The generator fills in this partial property's getter and setter. Assigning a string equal
    /// to the current one by ordinal comparison raises no events, while any different value, null
    /// included, raises both change events for VVregen04.
    /// </summary>
    [ObservableProperty]
    public partial string VVregen04 { get; set; }

    [ObservableProperty]
    public partial string VVdialogs01 { get; set; }

    [ObservableProperty]
    public partial string VVdialogs02 { get; set; }

    [ObservableProperty]
    public partial string VVdialogs03 { get; set; }

    [ObservableProperty]
    public partial string VVdialogs04 { get; set; }

    [ObservableProperty]
    public partial string VVdialogs05 { get; set; }

    [ObservableProperty]
    public partial string VVtour01 { get; set; }

    [ObservableProperty]
    public partial string VVtour02 { get; set; }

    [ObservableProperty]
    public partial string VVtour03 { get; set; }

    [ObservableProperty]
    public partial string VVtitle01 { get; set; }

    [ObservableProperty]
    public partial string VVtitle02 { get; set; }

    /// <summary>
    /// VVhideLegend and VVshowLegend are separate properties, so a change to one notifies only
    /// listeners of that name, not the other.
    /// </summary>
    [ObservableProperty]
    public partial string VVhideLegend { get; set; }

    [ObservableProperty]
    public partial string VVshowLegend { get; set; }

    [ObservableProperty]
    public partial string VVmenuClear { get; set; }

    [ObservableProperty]
    public partial string VVunlockAxis { get; set; }

    [ObservableProperty]
    public partial string VVtoggleStyle { get; set; }

    [ObservableProperty]
    public partial string VVsnapTop { get; set; }

    [ObservableProperty]
    public partial string VVsnapAver { get; set; }

    [ObservableProperty]
    public partial string VVsnapBot { get; set; }

    [ObservableProperty]
    public partial string VVresults { get; set; }

    [ObservableProperty]
    public partial string VVrequestingData { get; set; }

    [ObservableProperty]
    public partial string VVexampleData { get; set; }

    [ObservableProperty]
    public partial string VVsettings { get; set; }

    [ObservableProperty]
    public partial string VVhelp { get; set; }

    [ObservableProperty]
    public partial string VVclose { get; set; }

    [ObservableProperty]
    public partial string VVmin { get; set; }

    [ObservableProperty]
    public partial string VVmax { get; set; }

    [ObservableProperty]
    public partial string VVlogout { get; set; }

    /// <summary>
    /// The seven VVdate properties, 01 to 07, are independent: nothing here orders or links them,
    /// and each raises its own change notification.
    /// </summary>
    [ObservableProperty]
    public partial string VVdate01 { get; set; }

    [ObservableProperty]
    public partial string VVdate02 { get; set; }

    [ObservableProperty]
    public partial string VVdate03 { get; set; }

    [ObservableProperty]
    public partial string VVdate04 { get; set; }

    [ObservableProperty]
    public partial string VVdate05 { get; set; }

    [ObservableProperty]
    public partial string VVdate06 { get; set; }

    [ObservableProperty]
    public partial string VVdate07 { get; set; }
}
