/*
 * Keeps the application's formula templates in one lazily created shared instance. The list is
 * loaded at construction from the JSON in AppSettings.FormulaTemplatesJson and saved through the
 * injected local storage service. Adding and changing formulas go through
 * CreateAndValidateTemplate, which makes the formula text unique in the list with a " //n" suffix,
 * strips brackets and the suffix to get the bracketless form, collects the bracketed variable
 * names and runs the error check. Changes stay in memory until SaveFormulasLocally is called.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Classes;
using SiMon_Common.Extensions;
using SiMon_Common.Interfaces.Services;
using IxvaNor.Library.Models;
using System.Collections.ObjectModel;
using System.Text.Json;
using System.Text.RegularExpressions;

namespace IxvaNor.Library.Services;

public partial class FormulaProvider : ObservableObject
{
	private static FormulaProvider? _Instance;
	private readonly ILocalStorageService? _LocalStorageService;

	[ObservableProperty]
	private ObservableCollection<FormulaTemplate> _Formulas = [];

	/// <summary>
	/// The storage service is used only on the first call; later calls return the existing instance
	/// and ignore the argument.
	/// </summary>
	public static FormulaProvider GetInstance(ILocalStorageService localStorageService)
	{
		if (_Instance is not null) return _Instance;
		return _Instance = new FormulaProvider(localStorageService);
	}

	public static void ResetInstance()
	{
		// The next GetInstance call then builds a new provider and reloads the templates from
		// AppSettings.
		_Instance = null;
	}

	private FormulaProvider(ILocalStorageService localStorageService)
	{
		_LocalStorageService = localStorageService;
		if (AppSettings.FormulaTemplatesJson.IsNullOrEmpty()) return;

		// This deserialization is not guarded, so invalid JSON throws out of the constructor and
		// therefore out of GetInstance.
		List<FormulaTemplate>? templates = JsonSerializer.Deserialize<List<FormulaTemplate>>(AppSettings.FormulaTemplatesJson);
		if (templates is not null)
		{
			ObservableCollection<FormulaTemplate> formulas = [];
			foreach (FormulaTemplate formula in templates)
				formulas.Add(formula);
			// Assigning the backing field directly raises no change notification.
			_Formulas = formulas;
		}
	}

	public bool SaveFormulasLocally()
	{
		try
		{
			string json = JsonSerializer.Serialize(Formulas.ToList());
			if (json.IsNullOrEmpty() || _LocalStorageService is null) return false;
			// An exception while serializing or storing returns false instead of propagating.
			_LocalStorageService.StoreStringSetting("formula_templates_id", json);
			return true;
		}
		catch
		{
			return false;
		}
	}

	public bool AddFormula(string formula)
	{
		if (formula.IsNullOrEmpty()) return false;

		FormulaTemplate newFormulaTemplate = CreateAndValidateTemplate(formula);
		Formulas.Add(newFormulaTemplate);

		return true;
	}

	public bool ChangeFormula(FormulaTemplate template, string newFormula)
	{
		if (newFormula.IsNullOrEmpty()) return false;

		// Passing the old text as formulaToEdit skips the uniqueness suffix when the formula is
		// unchanged.
		FormulaTemplate newFormulaTemplate = CreateAndValidateTemplate(newFormula, template.Formula);
		int index = Formulas.IndexOf(template);
		if (index < 0 || index >= Formulas.Count) return false;
		Formulas[index] = newFormulaTemplate;
		return true;
	}

	public bool ChangeFormula(string oldFormula, string newFormula)
	{
		if (newFormula.IsNullOrEmpty()) return false;
		IEnumerable<FormulaTemplate> found = Formulas.Where(x => x.Formula == oldFormula);

		// Exactly one template must carry the old text; none, or several duplicates, returns
		// false.
		if (found.IsNullOrEmpty() || found.Count() != 1) return false;

		FormulaTemplate newFormulaTemplate = CreateAndValidateTemplate(newFormula, oldFormula);
		int index = Formulas.IndexOf(found.First());
		if (index < 0 || index >= Formulas.Count) return false;
		Formulas[index] = newFormulaTemplate;
		return true;
	}

	public bool TryRemoveFormulaByTemplate(FormulaTemplate template)
	{
		if (template is null) return false;
		// Returns true even when the template was not in the list.
		Formulas.Remove(template);
		return true;
	}

	public bool TryRemoveFormulaByFormula(string formula)
	{
		FormulaTemplate? found = null;
		// The match is exact and case-sensitive, and only the first match is removed.
		found = Formulas.FirstOrDefault(x => x.Formula.Equals(formula));

		if (found is null) return false;
		Formulas.Remove(found);
		return true;
	}

	public bool TryRemoveFormulaByBracketlessFormula(string bracketless)
	{
		FormulaTemplate? found = null;
		found = Formulas.FirstOrDefault(x => x.BracketlessFormula.Equals(bracketless));

		if (found is null) return false;
		Formulas.Remove(found);
		return true;
	}

	public static bool TestFormula(FormulaTemplate template)
	{
		return FormulaCalculator.CheckFormulaForErrors(template.BracketlessFormula, template.Variables);
	}

	public static bool TestFormula(string bracketless, List<string> variables)
	{
		return FormulaCalculator.CheckFormulaForErrors(bracketless, variables);
	}

	public FormulaTemplate CreateAndValidateTemplate(string formula, string formulaToEdit = "")
	{
		bool error = true;
		int i = 0;
		// Worked example: if "[a]+[b]" exists, the new one becomes "[a]+[b] //1"; if that also
		// exists, the text is cut at "//" and retried as "[a]+[b] //2". Any existing "//" comment
		// in the input is replaced the same way. When the text equals formulaToEdit, no suffix is
		// added even if identical templates exist.
		if (formula != formulaToEdit)
		{
			while (error)
			{
				error = false;
				foreach (FormulaTemplate item in Formulas)
				{
					if (item.Formula == formula)
					{
						i++;
						error = true;
						int index = formula.IndexOf("//");
						if (index >= 0) formula = formula[..index].Trim();

						formula += " //" + i;
						break;
					}
				}
			}
		}

		// "[a]+[b] //1" becomes "a+b //1" and then, with the suffix cut, "a+b".
		string bracketless = formula.Replace("[", "").Replace("]", "");

		int index1 = bracketless.IndexOf("//");
		if (index1 >= 0) bracketless = bracketless[..index1].Trim();

		List<string> variables = [];
		Regex regex = FormulaCalculator.VariablesInsideBrackets();
		// Variables come from the bracketed text, including any suffix; a repeated name is kept
		// once, in order of first appearance.
		MatchCollection matches = regex.Matches(formula);

		foreach (GroupCollection item in matches.Select(x => x.Groups))
		{
			if (variables.Contains(item[1].Value)) continue;
			variables.Add(item[1].Value);
		}
		bool hasError = TestFormula(bracketless, variables);
		return new FormulaTemplate(formula, bracketless, variables, DateTime.Now, hasError);
	}
}
