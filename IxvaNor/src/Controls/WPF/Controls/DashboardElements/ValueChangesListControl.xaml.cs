/*
 * Lists timestamped values of one selected entry of DataKonfigs, newest first, with left and right
 * buttons that step _Index through the entries and wrap at both ends. Regenerate picks the entry
 * on the Dispatcher and sets the label. It then awaits FetchDataForChangesList, which sends a
 * cancellable BusyMessage through Messenger, asks DataHandler for the last day of data and fills
 * _DisplayedList. After that, ValueChanged pushes each new value of the selected entry onto the
 * top and drops the bottom one. _SelectedDataKonfig and _DisplayedList are the state these steps
 * share; both must be set before live updates appear.
 */
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using SiMon_Classes;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Services;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements
{
    /// <summary>
    /// Interaction logic for ValueChangesListControl.xaml
    /// </summary>
    public partial class ValueChangesListControl : BaseDashboardElement, IValueChangesListElement
    {
        /// <summary>
        /// Passed on to DataHandler for each fetch; this control does not send on it directly.
        /// </summary>
        readonly private GalreRio.IWebsocketSender _WebsocketSender;

        /// <summary>
        /// Index of the shown entry; the buttons keep it in 0..Count-1 and wrap at both ends.
        /// </summary>
        private int _Index = 0;
        /// <summary>
        /// Entry whose change events are listed. Regenerate sets it, and ValueChanged matches
        /// senders against it by reference.
        /// </summary>
        private clsDataKonfig? _SelectedDataKonfig = null;
        /// <summary>
        /// Items bound to ValuesItemsControl, newest first. It is null from the start of a
        /// Regenerate until a fetch succeeds, and ValueChanged adds nothing while it is null.
        /// </summary>
        private ObservableCollection<DateValuePair>? _DisplayedList = null;

        public ValueChangesListControl(INotificationManagerService notificationService, 
            GalreRio.IWebsocketSender websocketSender, CommunityToolkit.Mvvm.Messaging.IMessenger messenger)
        {
            InitializeComponent();
            _WebsocketSender = websocketSender;
            NotificationService = notificationService;
            Messenger = messenger;
            // Default size is 2 wide and 3 high, with MinElementWidth 2, MaxElementWidth 3 and
            // MaxElementHeight 4.
            ElementWidth = 2;
            MaxElementHeight = 4;
            ElementHeight = 3;
            MaxElementWidth = 3;
            MinElementWidth = 2;
        }

        public ValueChangesListControl(INotificationManagerService notificationService, 
            GalreRio.IWebsocketSender websocketSender, CommunityToolkit.Mvvm.Messaging.IMessenger messenger, IDashboardElementData baseData)
            : this(notificationService, websocketSender, messenger)
        {
            // Unlike the fixed-size elements, the saved width and height replace the defaults
            // here.
            this.ElementWidth = baseData.ElementWidth;
            this.ElementHeight = baseData.ElementHeight;
            VerticalPosition = baseData.VerticalPosition;
            HorizontalPosition = baseData.HorizontalPosition;

            this.SNameToDescriptionMapper = baseData.SNameToDescriptionMapper;

            foreach (var dk in baseData.DataKonfigs)
            {
                this.DataKonfigs.Add(dk);
                dk.ValueChanged += ValueChanged;
            }
        }

        private async void RightButton_Click(object sender, RoutedEventArgs e)
        {
            // Wraps forward, for example from the last of three entries (2) back to 0. Regenerate
            // then selects the new entry and fetches its history.
            _Index++;
            if (_Index >= DataKonfigs.Count)
                _Index = 0;
            await Regenerate();
        }

        private async void LeftButton_Click(object sender, RoutedEventArgs e)
        {
            // Wraps backward from 0 to Count - 1.
            _Index--;
            if (_Index < 0)
                _Index = DataKonfigs.Count - 1;
            await Regenerate();
        }

        public override void ShowHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Visible;
        }
        public override void HideHighlight()
        {
            HighlightingBorder.Visibility = Visibility.Hidden;
        }
        protected override void Highlight()
        {
            HighlightingBorder.Opacity = 0.9;
        }
        protected override void RemoveHighlight()
        {
            HighlightingBorder.Opacity = 0.6;
        }

        /// <summary>
        /// Adds the newest value of the selected config at the top.
        /// </summary>
        protected override void ValueChanged(object sender, PropertyChangedEventArgs e)
        {
            // Nothing is added until a Regenerate has selected an entry and a fetch has filled the
            // list.
            if (_SelectedDataKonfig == null || _DisplayedList == null) return;
            // Events from configs that are not selected are ignored.
            if (!ReferenceEquals(sender, _SelectedDataKonfig)) return;

            Dispatcher.Invoke(() =>
            {
                // A LastValue that does not parse as a double is skipped without any notice.
                if (!double.TryParse(_SelectedDataKonfig.LastValue, out double value)) return;
                var item = new DateValuePair(value: value, date: _SelectedDataKonfig.get_lastvalueupdate(true));
                // Inserting at the top and removing at the bottom keeps the count fixed. With 50
                // items, the new value becomes item 0 and the old item 49 is dropped. An empty
                // list stays empty, because the single inserted item is removed again.
                _DisplayedList.Insert(0, item);
                _DisplayedList.RemoveAt(_DisplayedList.Count - 1);

                // Clearing ItemsSource and rewrapping the list in a new CollectionView makes the
                // control rebuild its items from the updated list.
                ValuesItemsControl.ItemsSource = null;
                ValuesItemsControl.ItemsSource = new CollectionView(_DisplayedList);
                ValuesItemsControl.UpdateLayout();
            });
        }

        #region IDashboardElement
        public override async Task Regenerate()
        {
            try
            {
                // The async lambda returns a Task that is awaited here as well, so the work has
                // finished and its exceptions reach this catch.
                await await Dispatcher.InvokeAsync(new Func<Task>(async () =>
                {
                    // With no entries the list is bound to an empty collection and no fetch is
                    // made.
                    if (DataKonfigs.Count == 0)
                    {
                        LeftButton.Visibility = Visibility.Hidden;
                        RightButton.Visibility = Visibility.Hidden;
                        LabelTextBlock.Text = "No dk";
                        _DisplayedList = new ObservableCollection<DateValuePair>(new List<DateValuePair>());
                        ValuesItemsControl.ItemsSource = _DisplayedList;
                    }
                    else
                    {
                        // Same guard as in the other elements: an _Index outside the list leaves
                        // the current display untouched.
                        if (_Index < 0 || _Index >= DataKonfigs.Count)
                            return;

                        if (DataKonfigs.Count == 1)
                        {
                            LeftButton.Visibility = Visibility.Hidden;
                            RightButton.Visibility = Visibility.Hidden;
                        }
                        else
                        {
                            LeftButton.Visibility = Visibility.Visible;
                            RightButton.Visibility = Visibility.Visible;
                        }

                        // From here on ValueChanged only accepts events from this entry.
                        var dk = DataKonfigs[_Index];
                        _SelectedDataKonfig = dk;

                        SNameToDescriptionMapper.TryGetValue(dk.sName, out string? description);
                        if (description is null)
                            description = dk.sName;

                        // The label is the description and the Einheit, separated by a space.
                        LabelTextBlock.Text = $"{description} {dk.Einheit}";

                        // The list is cleared first and replaced only on success. If the fetch
                        // fails, the list stays empty under the new label.
                        _DisplayedList = null;
                        ValuesItemsControl.ItemsSource = null;
                        // The fetch is awaited inside the dispatched lambda, so its continuation
                        // binds the result on the UI thread.
                        await FetchDataForChangesList(dk);

                    }
                }));
            }
            catch (Exception ex)
            {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
        }
        /// <summary>
        /// Loads the values of dk from one day ago up to now and binds them newest first. Without a
        /// Messenger it returns at once, and the list stays cleared.
        /// </summary>
        private async Task FetchDataForChangesList(clsDataKonfig dk)
        {
            if (Messenger == null) return;

            var tokenSource = new System.Threading.CancellationTokenSource();
            try
            {
                var busyMessage = new BusyMessage(true, "Requesting Data", false);
                // Cancelling from the busy indicator cancels tokenSource, whose token is passed
                // into the fetch.
                busyMessage.SetCancellable(tokenSource.Cancel);
                Messenger.Send(busyMessage);

                var dataHandler = DataHandler.GetInstance(NotificationService);
                var fetchingResult = await dataHandler.TryAddAndFetch(dk, dk.sName,
                    DateTime.Now.AddDays(-1), DateTime.Now,
                    _WebsocketSender, Messenger, tokenSource.Token);
                tokenSource.Dispose();

                // The list is built only when there is data and the Values and Dates arrays have
                // equal length, so that index i pairs them. Otherwise the list stays cleared.
                if (fetchingResult.HasData && fetchingResult.Values.Length == fetchingResult.Dates.Length)
                {
                    List<DateValuePair> dateValues = new();
                    var dates = fetchingResult.Dates;
                    var values = fetchingResult.Values;
                    for (int i = 0; i < dates.Length; i++)
                        dateValues.Add(new DateValuePair(values[i], dates[i]));
                    // Reversing puts the last returned pair at the top, which is also where
                    // ValueChanged inserts new values.
                    dateValues.Reverse();
                    _DisplayedList = new ObservableCollection<DateValuePair>(dateValues);
                    ValuesItemsControl.ItemsSource = _DisplayedList;
                }
            }
            catch (Exception ex)
            {
                NotificationService?.ShowError("", ex.Message, TextNotificationArgs.Headerless);
            }
            finally
            {
                tokenSource.Dispose();
                // Runs whether the fetch succeeded, failed or was cancelled, so the busy indicator
                // is switched off in each case.
                Messenger.Send(new BusyMessage(false, "Requesting Data", false));
            }
        }

        #endregion IDashboardElement
    }
}
