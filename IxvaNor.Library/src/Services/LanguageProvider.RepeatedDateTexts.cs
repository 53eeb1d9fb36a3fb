/*
 * Declares string fields that the MVVM Toolkit source generator turns into public properties on
 * this partial class. Each generated setter raises PropertyChanged through ObservableObject, so
 * views bound to these texts refresh when a value is assigned.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services;

public partial class LanguageProvider : ObservableObject, IxvaNor.Library.Interfaces.ILanguageProvider
{
	/// <summary>
	/// The generated property drops the leading underscore, so this field is exposed as VVdate08.
	/// Assign the property rather than the field, or no change notification is raised.
	/// </summary>
	[ObservableProperty]
	private string _VVdate08;

	[ObservableProperty]
	private string _VVdate09;

	[ObservableProperty]
	private string _VVdate10;

	[ObservableProperty]
	private string _VVdate11;

	[ObservableProperty]
	private string _VVdate12;

	[ObservableProperty]
	private string _VVdate13;

	[ObservableProperty]
	private string _VVdate14;

	[ObservableProperty]
	private string _VVdate15;

	[ObservableProperty]
	private string _VVdate16;

	[ObservableProperty]
	private string _VVdate17;

	[ObservableProperty]
	private string _VVdate18;

	[ObservableProperty]
	private string _VVdate19;

	[ObservableProperty]
	private string _VVdate20;

	[ObservableProperty]
	private string _VVdate21;

	[ObservableProperty]
	private string _VVdate22;

	[ObservableProperty]
	private string _VVdate23;

	[ObservableProperty]
	private string _VVdate24;

	/// <summary>
	/// As with every field here, the generated setter skips the update and raises no event when the
	/// new text equals the current one.
	/// </summary>
	[ObservableProperty]
	private string _VVdata;

	[ObservableProperty]
	private string _VVlineY;

	[ObservableProperty]
	private string _VVmatchOnlyValues;

	[ObservableProperty]
	private string _VVtimespan01;

	[ObservableProperty]
	private string _VVtimespan02;

	[ObservableProperty]
	private string _VVtimespan03;

	[ObservableProperty]
	private string _VVtimespan04;

	[ObservableProperty]
	private string _VVtimes01;

	[ObservableProperty]
	private string _VVtimes02;

	[ObservableProperty]
	private string _VVtimes03;

	[ObservableProperty]
	private string _VVtimes04;

	[ObservableProperty]
	private string _VVtimes05;

	[ObservableProperty]
	private string _VVtimes06;

	[ObservableProperty]
	private string _VVtimes07;

	[ObservableProperty]
	private string _VVuserSelection;

	[ObservableProperty]
	private string _VVperformance;

	[ObservableProperty]
	private string _VVtype;

	[ObservableProperty]
	private string _VVcurrVal;
}
