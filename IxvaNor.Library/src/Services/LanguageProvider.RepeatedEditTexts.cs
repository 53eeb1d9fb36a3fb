/*
 * Holds a set of display texts as string fields on a partial class that derives from
 * ObservableObject and implements ILanguageProvider. The CommunityToolkit.Mvvm source generator
 * turns each [ObservableProperty] field into a public property whose setter raises change
 * notifications, so anything bound to a text refreshes when it is reassigned. Nothing in this part
 * assigns the fields, so each stays null until set.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using SiMon_Classes;
using IxvaNor.Library.Interfaces;

namespace IxvaNor.Library.Services
{
    public partial class LanguageProvider : ObservableObject, ILanguageProvider
    {
        //Language
        [ObservableProperty]
        private string _VVfrom;

        /// <summary>
        /// The generated property drops the leading underscore, so _VVedit becomes VVedit; renaming
        /// a field renames its property and breaks any binding or lookup that uses the old name.
        /// </summary>
        [ObservableProperty]
        private string _VVedit;

        [ObservableProperty]
        private string _VVeditname;

        [ObservableProperty]
        private string _VVexecute;

        [ObservableProperty]
        private string _VVto;

        /// <summary>
        /// Each numbered field is its own property, not a collection, so a new entry needs a new
        /// field.
        /// </summary>
        [ObservableProperty]
        private string _VVsync01;

        [ObservableProperty]
        private string _VVsync02;

        [ObservableProperty]
        private string _VVsync03;

        [ObservableProperty]
        private string _VVsync04;

        [ObservableProperty]
        private string _VVsync05;

        [ObservableProperty]
        private string _VVsync06;

        [ObservableProperty]
        private string _VVsync07;

        [ObservableProperty]
        private string _VVsync08;

        [ObservableProperty]
        private string _VVsync09;

        [ObservableProperty]
        private string _VVswapMenuSide;

        [ObservableProperty]
        private string _VVdatarow;

        /// <summary>
        /// The generated setter raises notifications only when the new value differs from the
        /// current one.
        /// </summary>
        [ObservableProperty]
        private string _VVdelete01;

        [ObservableProperty]
        private string _VVdelete02;

        [ObservableProperty]
        private string _VVdelete03;

        [ObservableProperty]
        private string _VVdelete04;

        [ObservableProperty]
        private string _VVdelete05;

        [ObservableProperty]
        private string _VVdelete06;

        [ObservableProperty]
        private string _VVdelete07;

        [ObservableProperty]
        private string _VVfile01;

        [ObservableProperty]
        private string _VVadd01;

        [ObservableProperty]
        private string _VVadd02;

        [ObservableProperty]
        private string _VVadd03;

        [ObservableProperty]
        private string _VVadd04;

        [ObservableProperty]
        private string _VVadd05;

        [ObservableProperty]
        private string _VVadd06;

        [ObservableProperty]
        private string _VVadd07;

        [ObservableProperty]
        private string _VVadd08;

        [ObservableProperty]
        private string _VVadd09;

        [ObservableProperty]
        private string _VVadd10;

        [ObservableProperty]
        private string _VVadd11;

        /// <summary>
        /// Adding another text means declaring another attributed field like this one.
        /// </summary>
        [ObservableProperty]
        private string _VVadd12;
    }
}
