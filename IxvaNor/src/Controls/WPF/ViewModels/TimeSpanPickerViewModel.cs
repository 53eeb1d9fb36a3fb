/*
 * Holds the editable state of a time span picker whose "from" and "to" ends are each either an
 * absolute date or a relative anchor plus a signed offset. The main constructor unpacks two
 * DiagramDateWrapper values into flat bindable properties. The Confirm and Save commands pack
 * those properties back into new wrappers and raise InputConfirmed, with Save flagging the result
 * as save-only. Cancel raises InputCancelled, and flipping an offset's sign puts that end back
 * into relative mode.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.ViewModels;
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace IxvaNor.Controls.WPF.ViewModels
{
    public partial class TimeSpanPickerViewModel : ViewModelBase
    {
        [ObservableProperty]
        private ILanguageProvider _LanguageProvider;
        public delegate void TimeSpanConfirmed(object sender, TimeSpanConfirmedEventArgs e);

        public TimeSpanPickerViewModel(DiagramDateWrapper fromDate, DiagramDateWrapper toDate, ILanguageProvider languageProvider)
        {
            LanguageProvider = languageProvider;

            AbsoluteFromDate = fromDate.AbsoluteDateTime ?? DateTime.Now.AddDays(-2);
            AbsoluteToDate = toDate.AbsoluteDateTime ?? DateTime.Now;

            // A missing offset counts as negative. The sign is kept apart from the magnitude in
            // FromOffset and ToOffset and is applied again in InputConfirmedEvent.
            FromOffsetIsNegative = fromDate.RelativeDateOffset == null || fromDate.RelativeDateOffset.Value < 0;
            ToOffsetIsNegative = toDate.RelativeDateOffset == null || toDate.RelativeDateOffset.Value < 0;

            // Without an offset the from magnitude defaults to 2, or to 0 when an anchor date is
            // set. For example, an anchor with a null offset gives FromOffset 0 and
            // FromOffsetIsNegative true.
            var defaultFrom = 2;
            if(fromDate.RelativeDate != null) defaultFrom = 0;
            FromOffset = fromDate.RelativeDateOffset == null ? defaultFrom : Math.Abs(fromDate.RelativeDateOffset.Value);
            ToOffset = toDate.RelativeDateOffset == null ? 0 : Math.Abs(toDate.RelativeDateOffset.Value);


            FromIsAbsolute = fromDate.IsAbsolute;
            ToIsAbsolute = toDate.IsAbsolute;

            // The enums are held as ints for binding. A missing anchor becomes 0 and a missing
            // offset type becomes 2, matching the field initializers.
            this.FromRelativeDateIndex1 = (int?)(fromDate.RelativeDate) ?? default;
            this.FromRelativeDateIndex2 = (int?)(fromDate.RelativeDateOffset?.OffsetType) ?? 2;

            this.ToRelativeDateIndex1 = (int?)(toDate.RelativeDate) ?? default;
            this.ToRelativeDateIndex2 = (int?)(toDate.RelativeDateOffset?.OffsetType) ?? 2;
        }

        /// <summary>
        /// Every other property keeps its field initializer. The backing field is set directly, so
        /// no change notification is raised for LanguageProvider.
        /// </summary>
        public TimeSpanPickerViewModel(ILanguageProvider languageProvider)
        {
            _LanguageProvider = languageProvider;
            AbsoluteFromDate = DateTime.Now.AddDays(-2);
            AbsoluteToDate = DateTime.Now;
        }

        protected void InputConfirmedEvent(bool isSaveOnly = false)
        {
            // With no subscriber, nothing is built and the call simply returns.
            if (InputConfirmed == null) return;

            //If offset is negative, turn to negative value
            var fromOffsetValue = FromOffsetIsNegative ? -FromOffset : FromOffset;
            var toOffsetValue = ToOffsetIsNegative ? -ToOffset : ToOffset;

            // The absolute date, the offset and the anchor are all passed on whatever the mode.
            // FromIsAbsolute tells the receiver which of them applies.
            var fromDateNew = new DiagramDateWrapper(AbsoluteFromDate, new RelativeDateOffset((RelativeDateOffsets)this.FromRelativeDateIndex2, fromOffsetValue), (RelativeDates?)this.FromRelativeDateIndex1, this.FromIsAbsolute);
            var toDateNew = new DiagramDateWrapper(AbsoluteToDate, new RelativeDateOffset((RelativeDateOffsets)this.ToRelativeDateIndex2, toOffsetValue), (RelativeDates?)this.ToRelativeDateIndex1, this.ToIsAbsolute);

            InputConfirmed(this, new TimeSpanConfirmedEventArgs(isSaveOnly, fromDateNew, toDateNew));
        }

        public event TimeSpanConfirmed InputConfirmed;
        public event EventHandler InputCancelled;

        [ObservableProperty] private DateTime _AbsoluteFromDate;
        [ObservableProperty] private DateTime _AbsoluteToDate;
        [ObservableProperty] private bool _FromOffsetIsNegative = true;
        [ObservableProperty] private bool _ToOffsetIsNegative = false;
        [ObservableProperty] private int _FromOffset = 2;
        [ObservableProperty] private int _ToOffset = 0;
        [ObservableProperty] private bool _FromIsAbsolute = false;
        [ObservableProperty] private bool _ToIsAbsolute = false;
        [ObservableProperty] private int _FromRelativeDateIndex1 = 0;
        [ObservableProperty] private int _FromRelativeDateIndex2 = 2;
        [ObservableProperty] private int _ToRelativeDateIndex1 = 0;
        [ObservableProperty] private int _ToRelativeDateIndex2 = 2;
        
        /// <summary>
        /// Theme resources are looked up once per instance. A missing key or a resource of another
        /// type leaves the value null.
        /// </summary>
        [ObservableProperty] private Brush _BackgroundColor = Application.Current.TryFindResource("VVBackground_Dark01") as Brush;
        [ObservableProperty] private Brush _BorderColor = Application.Current.TryFindResource("VVBackground_Dark02") as Brush;
        [ObservableProperty] private Brush _TextColor = Application.Current.TryFindResource("VVText_Light01") as Brush;
        [ObservableProperty] private Color? _ShadowColor = Application.Current.TryFindResource("VVBackground_Dark01_Color") as Color?;
        [ObservableProperty] private CultureInfo _CultureInfo = CultureInfo.CurrentCulture;
        
        /// <summary>
        /// Changing the sign edits the relative offset, so that end switches to relative mode.
        /// </summary>
        partial void OnFromOffsetIsNegativeChanged(bool value) => this.FromIsAbsolute = false;
        partial void OnToOffsetIsNegativeChanged(bool value) => this.ToIsAbsolute = false;

        /// <summary>
        /// The toolkit generates ConfirmCommand from this method for binding.
        /// </summary>
        [RelayCommand]
        public void Confirm()
        {
            InputConfirmedEvent();
        }

        [RelayCommand]
        public void Save()
        {
            // The event args carry the save-only flag, so handlers can tell a save apart from a
            // confirm.
            InputConfirmedEvent(true);
        }

        [RelayCommand]
        public void Cancel()
        {
            // Without a subscriber, cancelling does nothing.
            if (InputCancelled == null) return;
            InputCancelled(this, EventArgs.Empty);
        }

    }
}
