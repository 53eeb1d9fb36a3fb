/*
 * Keeps a formula's name, template, matching options and source names as observable properties
 * that the MVVM toolkit's generated setters report on change. The constructor assigns the backing
 * fields directly, so building an instance raises no change notifications.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.Collections.Generic;

namespace IxvaNor.Library.Services
{
    public partial class FormulaInstance : ObservableObject
    {
        public FormulaInstance(string Name, FormulaTemplate Template, bool MatchOnlyOnExistingValues, Models.Enums.ValueMatchingType ValueMatchingType, List<string> SourceNames)
        {
            // Writing the fields rather than the generated properties skips the change events and
            // their equality checks while the object is being built.
            this._Name = Name;
            this._FormulaTemplate = Template;
            this._MatchOnlyOnExistingValues = MatchOnlyOnExistingValues;
            this._ValueMatchingType = ValueMatchingType;
            this._SourceNames = SourceNames;
        }

        [ObservableProperty]
        private string _Name;

        [ObservableProperty]
        private FormulaTemplate _FormulaTemplate;

        [ObservableProperty]
        private bool _MatchOnlyOnExistingValues;

		[ObservableProperty]
		private Models.Enums.ValueMatchingType _ValueMatchingType;

        /// <summary>
        /// Only assigning a new list raises a change notification; adding or removing names in the
        /// existing list does not.
        /// </summary>
        [ObservableProperty]
        private List<string> _SourceNames;
    }
}
