/*
 * Exposes the application's display texts as settable string properties and lets a caller switch
 * the language by key or by CultureInfo. The interface declares no change notification, so whether
 * bound text follows a language switch depends on the implementation.
 */
using System.Globalization;

namespace IxvaNor.Library.Interfaces
{
    public interface ILanguageProvider
    {
        #region Public Methods

        /// <summary>
        /// Takes the language as a plain string key; the interface fixes neither the key's format
        /// nor what happens when the key is unknown.
        /// </summary>
        void ChangeLanguage(string langKey);

        /// <summary>
        /// Makes the same switch from a CultureInfo, so a caller that already holds a culture
        /// object can pass it straight in instead of a key.
        /// </summary>
        void ChangeLanguage(CultureInfo cultureInfo);

        /// <summary>
        /// Every text below has a public setter as well as a getter, so any holder of the interface
        /// can overwrite a text, not only ChangeLanguage.
        /// </summary>
        public string VVaddAll { get; set; }

        public string VVaddRemaining { get; set; }

        public string VVabsoluteDate { get; set; }

        public string VVapply { get; set; }

        /// <summary>
        /// The aggregation texts are a pair numbered 01 and 02; the interface gives no other key
        /// that ties either one to a use.
        /// </summary>
        public string VVaggregation01 { get; set; }

        public string VVaggregation02 { get; set; }

        public string VVcancel { get; set; }

        public string VVclose { get; set; }

        public string VVchange { get; set; }

        public string VVclearCache { get; set; }

        public string VVchangePosition { get; set; }

        public string VVcsv { get; set; }

        /// <summary>
        /// The chart type series runs from 01 to 04 and then jumps to 10 and 11, making six entries
        /// in all, so a number in this series does not equal its position.
        /// </summary>
        public string VVchartType01 { get; set; }

        public string VVchartType02 { get; set; }

        public string VVchartType03 { get; set; }

        public string VVchartType04 { get; set; }

        public string VVchartType10 { get; set; }

        public string VVchartType11 { get; set; }

        /// <summary>
        /// The dash series starts at 00, unlike the other numbered series here, and runs to 10,
        /// which gives eleven entries.
        /// </summary>
        public string VVdash00 { get; set; }

        public string VVdash01 { get; set; }

        public string VVdash02 { get; set; }

        public string VVdash03 { get; set; }

        public string VVdash04 { get; set; }

        public string VVdash05 { get; set; }

        public string VVdash06 { get; set; }

        public string VVdash07 { get; set; }

        public string VVdash08 { get; set; }

        public string VVdash09 { get; set; }

        public string VVdash10 { get; set; }

        public string VVedit { get; set; }

        public string VVeditname { get; set; }

        public string VVexecute { get; set; }

        public string VVfetchingSetting { get; set; }

        public string VVformula { get; set; }

        public string VVformulaCreator { get; set; }

        public string VVformulaError { get; set; }

        /// <summary>
        /// VVfrom and VVto are declared side by side as a pair of plain strings.
        /// </summary>
        public string VVfrom { get; set; }

        public string VVto { get; set; }

        public string VVsave { get; set; }

        public string VVsaveFormulas { get; set; }

        /// <summary>
        /// The sync texts form a series of nine, numbered 01 to 09.
        /// </summary>
        public string VVsync01 { get; set; }

        public string VVsync02 { get; set; }

        public string VVsync03 { get; set; }

        public string VVsync04 { get; set; }

        public string VVsync05 { get; set; }

        public string VVsync06 { get; set; }

        public string VVsync07 { get; set; }

        public string VVsync08 { get; set; }

        public string VVsync09 { get; set; }

        public string VVswapMenuSide { get; set; }

        public string VVdatarow { get; set; }

        /// <summary>
        /// The delete texts form a series of seven, numbered 01 to 07.
        /// </summary>
        public string VVdelete01 { get; set; }

        public string VVdelete02 { get; set; }

        public string VVdelete03 { get; set; }

        public string VVdelete04 { get; set; }

        public string VVdelete05 { get; set; }

        public string VVdelete06 { get; set; }

        public string VVdelete07 { get; set; }

        public string VVfile01 { get; set; }

        /// <summary>
        /// The add texts form a series of twelve, numbered 01 to 12; VVaddAll and VVaddRemaining
        /// near the top stand apart from this series.
        /// </summary>
        public string VVadd01 { get; set; }

        public string VVadd02 { get; set; }

        public string VVadd03 { get; set; }

        public string VVadd04 { get; set; }

        public string VVadd05 { get; set; }

        public string VVadd06 { get; set; }

        public string VVadd07 { get; set; }

        public string VVadd08 { get; set; }

        public string VVadd09 { get; set; }

        public string VVadd10 { get; set; }

        public string VVadd11 { get; set; }

        public string VVadd12 { get; set; }

        /// <summary>
        /// The layout texts form a series of thirteen, the longest numbered series after the date
        /// texts.
        /// </summary>
        public string VVlayout01 { get; set; }

        public string VVlayout02 { get; set; }

        public string VVlayout03 { get; set; }

        public string VVlayout04 { get; set; }

        public string VVlayout05 { get; set; }

        public string VVlayout06 { get; set; }

        public string VVlayout07 { get; set; }

        public string VVlayout08 { get; set; }

        public string VVlayout09 { get; set; }

        public string VVlayout10 { get; set; }

        public string VVlayout11 { get; set; }

        public string VVlayout12 { get; set; }

        public string VVlayout13 { get; set; }

        public string VVonlyHistory { get; set; }

        public string VVproperties { get; set; }

        public string VVpopout { get; set; }

        public string VVconfirm { get; set; }

        /// <summary>
        /// The config texts form a series of five, numbered 01 to 05.
        /// </summary>
        public string VVconfig01 { get; set; }

        public string VVconfig02 { get; set; }

        public string VVconfig03 { get; set; }

        public string VVconfig04 { get; set; }

        public string VVconfig05 { get; set; }

        /// <summary>
        /// The dklist texts form a series of seven, numbered 01 to 07.
        /// </summary>
        public string VVdklist01 { get; set; }

        public string VVdklist02 { get; set; }

        public string VVdklist03 { get; set; }

        public string VVdklist04 { get; set; }

        public string VVdklist05 { get; set; }

        public string VVdklist06 { get; set; }

        public string VVdklist07 { get; set; }

        public string VVrelativeDate { get; set; }

        public string VVreset { get; set; }

        /// <summary>
        /// The regen texts form a series of four, numbered 01 to 04.
        /// </summary>
        public string VVregen01 { get; set; }

        public string VVregen02 { get; set; }

        public string VVregen03 { get; set; }

        public string VVregen04 { get; set; }

        /// <summary>
        /// The dialogs texts form a series of five, followed by three tour texts and two title
        /// texts.
        /// </summary>
        public string VVdialogs01 { get; set; }

        public string VVdialogs02 { get; set; }

        public string VVdialogs03 { get; set; }

        public string VVdialogs04 { get; set; }

        public string VVdialogs05 { get; set; }

        public string VVtour01 { get; set; }

        public string VVtour02 { get; set; }

        public string VVtour03 { get; set; }

        public string VVtitle01 { get; set; }

        public string VVtitle02 { get; set; }

        public string VVhideLegend { get; set; }

        public string VVhelp { get; set; }

        public string VVshowLegend { get; set; }

        public string VVmenuClear { get; set; }

        public string VVunlockAxis { get; set; }

        public string VVtoggleStyle { get; set; }

        public string VVsnapTop { get; set; }

        public string VVsnapAver { get; set; }

        public string VVsnapBot { get; set; }

        public string VVresults { get; set; }

        public string VVrequestingData { get; set; }

        public string VVexampleData { get; set; }

        public string VVsettings { get; set; }

        /// <summary>
        /// The date texts form a series of twenty-four, numbered 01 to 24, the largest series here.
        /// The interface offers no lookup by number, so a caller must name the exact property.
        /// </summary>
        public string VVdate01 { get; set; }

        public string VVdate02 { get; set; }

        public string VVdate03 { get; set; }

        public string VVdate04 { get; set; }

        public string VVdate05 { get; set; }

        public string VVdate06 { get; set; }

        public string VVdate07 { get; set; }

        public string VVdate08 { get; set; }

        public string VVdate09 { get; set; }

        public string VVdate10 { get; set; }

        public string VVdate11 { get; set; }

        public string VVdate12 { get; set; }

        public string VVdate13 { get; set; }

        public string VVdate14 { get; set; }

        public string VVdate15 { get; set; }

        public string VVdate16 { get; set; }

        public string VVdate17 { get; set; }

        public string VVdate18 { get; set; }

        public string VVdate19 { get; set; }

        public string VVdate20 { get; set; }

        public string VVdate21 { get; set; }

        public string VVdate22 { get; set; }

        public string VVdate23 { get; set; }

        public string VVdate24 { get; set; }

        public string VVdata { get; set; }

        public string VVlineY { get; set; }

        public string VVmatchOnlyValues { get; set; }

        /// <summary>
        /// Four timespan texts are followed by a separate series of seven times texts; the two
        /// series do not share numbers.
        /// </summary>
        public string VVtimespan01 { get; set; }

        public string VVtimespan02 { get; set; }

        public string VVtimespan03 { get; set; }

        public string VVtimespan04 { get; set; }

        public string VVtimes01 { get; set; }

        public string VVtimes02 { get; set; }

        public string VVtimes03 { get; set; }

        public string VVtimes04 { get; set; }

        public string VVtimes05 { get; set; }

        public string VVtimes06 { get; set; }

        public string VVtimes07 { get; set; }

        public string VVuserSelection { get; set; }

        public string VVperformance { get; set; }

        public string VVtype { get; set; }

        public string VVcurrVal { get; set; }

        public string VVlastUpdate { get; set; }

        public string VVunit { get; set; }

        public string VVhistory { get; set; }

        public string VVdescription { get; set; }

        /// <summary>
        /// This is the last member. A text added to the interface must be implemented by every
        /// implementing class, or those classes no longer compile.
        /// </summary>
        public string VVshowInfoNotification { get; set; }

        #endregion Public Methods
    }
}
