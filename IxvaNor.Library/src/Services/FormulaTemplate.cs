/*
 * Holds one formula template as observable properties: its text as entered, the bracketless form,
 * variable names, creation time and error flag. Replacing the Variables list raises a
 * notification, but changing its contents does not.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace IxvaNor.Library.Services;

public partial class FormulaTemplate(string Formula, string BracketlessFormula, List<string> Variables, DateTime CreationDate, bool HasError) : ObservableObject
{
	[ObservableProperty]
	private string _Formula = Formula;

	[ObservableProperty]
	private string _BracketlessFormula = BracketlessFormula;

	[ObservableProperty]
	private List<string> _Variables = Variables;

	[ObservableProperty]
	private DateTime _CreationDate = CreationDate;

	[ObservableProperty]
	private bool _HasError = HasError;
}
