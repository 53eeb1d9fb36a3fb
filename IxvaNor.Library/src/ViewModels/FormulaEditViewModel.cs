/*
 * Backs a formula editing view. The user picks a formula template, gives each template variable a
 * source, and can then either run the formula over the last three days or confirm it as a named
 * formula instance. Templates are added, changed, removed and saved through the FormulaProvider
 * returned by FormulaProvider.GetInstance, while execution goes through FormulaCalculator with the
 * messenger and websocket sender. ExecuteFormula wraps its work in a pair of busy messages on the
 * messenger. Confirmation and cancellation reach the hosting view through the InputConfirmed and
 * InputCancelled events, and notifications appear in English or German depending on
 * AppSettings.Language.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Messages;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Events;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using GalreRio;

namespace IxvaNor.Library.ViewModels;

public partial class FormulaEditViewModel : ViewModelBase
{
    public FormulaEditViewModel(
        clsCacheBase cache, 
        IWebsocketSender sender, 
        IMessenger messenger, 
        ILocalStorageService localStorageService, 
        ILanguageProvider languageProvider,
        INotificationManagerService notificationService)
    {
        _WebsocketSender = sender;
        Cache = cache;
        _Messenger = messenger;
        LanguageProvider = languageProvider;
        NotificationService = notificationService;
        // The provider comes from the static GetInstance call with the local storage service, not
        // from a constructor argument.
        FormulaProvider = FormulaProvider.GetInstance(localStorageService);
    }

    public clsCacheBase Cache { get; }

    [ObservableProperty]
    private bool _HighlightBorderVisibility;
    [ObservableProperty]
    private double _HighlightBorderOpacity;

    [ObservableProperty]
    private FetchingResult _GeneralValueFetchingResult;

    [ObservableProperty]
    private ObservableCollection<double> _FetchingResultDates = new ObservableCollection<double>();
    [ObservableProperty]
    private ObservableCollection<double> _FetchingResultValues = new ObservableCollection<double>();

    [ObservableProperty]
    private string _FormulaContent = "";

    [ObservableProperty]
    private string _FormulaName = "";

    [ObservableProperty]
    private ValueMatchingType _ValueMatchingType = ValueMatchingType.Minute;

    [ObservableProperty]
    private bool _MatchOnlyOnExistingValues = false;

    [ObservableProperty]
    private FormulaTemplate _SelectedTemplate = null;

    [ObservableProperty]
    private FormulaTemplate _TemplateToEdit = null;

    /// <summary>
    /// Each tuple pairs a template variable name (Item1) with its chosen source (Item2). An empty
    /// Item2 means no source has been chosen, which blocks both execution and confirmation.
    /// </summary>
    [ObservableProperty]
    private ObservableCollection<Tuple<string, string>> _VariableSources = new ObservableCollection<Tuple<string, string>>();

    [ObservableProperty]
    private FormulaProvider _FormulaProvider;

    [ObservableProperty]
    private ILanguageProvider _LanguageProvider;

    [ObservableProperty]
    private INotificationManagerService _NotificationService;

    private readonly IWebsocketSender _WebsocketSender;
    private readonly IMessenger _Messenger;

    partial void OnSelectedTemplateChanged(FormulaTemplate? oldValue, FormulaTemplate? newValue)
    {
        // Clearing the selection to null leaves the previous variable rows in place. Otherwise,
        // the old rows are replaced by one row per variable with an empty source, so a template
        // with variables a and b yields ("a","") and ("b","").
        if (VariableSources == null || newValue == null) return;

        VariableSources.Clear();
        foreach (var variable in newValue.Variables)
            VariableSources.Add(Tuple.Create(variable, ""));
    }

    [RelayCommand]
    public void SaveFormulas()
    {
        // The boolean from SaveFormulasLocally alone decides whether success or failure is shown.
        var saved = FormulaProvider.SaveFormulasLocally();
        if (saved) ShowGenericSuccess("Formulas saved", "Formeln gespeichert");
        else ShowGenericError("Saving formulas failed", "Formeln speichern fehlgeschlagen");
    }

    [RelayCommand]
    public async Task ExecuteFormula()
    {
        if (SelectedTemplate == null) return;
        // Sources are passed to the calculator positionally, in row order, so every row must be
        // filled first.
        if (VariableSources.Any(x => x.Item2.IsNullOrEmpty()))
        {
            ShowGenericError("Missing variable entries", "Fehlende Variablen Einträge");
            return;
        }

        // The token source's Cancel is attached to the busy message so the busy display can stop
        // the run, and its token is passed to ExecuteCode.
        var cancellationTokenSource = new CancellationTokenSource();
        try
        {
            var cancelRequestedMessage = new BusyMessage(true, "Executing formula");
            cancelRequestedMessage.SetCancellable(cancellationTokenSource.Cancel);
            _Messenger.Send(cancelRequestedMessage);

            // The window runs from three days before now up to now, for example from noon three
            // days ago to noon today.
            var fetchingResult = await FormulaCalculator.ExecuteCode(
                    VariableSources.Select(x => x.Item2).ToList(),
                    SelectedTemplate.Formula, 
                    MatchOnlyOnExistingValues, 
                    ValueMatchingType,
                    _Messenger, _WebsocketSender,
                    DateTime.Now.AddDays(-3), DateTime.Now, cancellationTokenSource.Token);

            // A null result also clears earlier results, so stale data is not left next to the
            // error message.
            if (fetchingResult == null)
            {
                GeneralValueFetchingResult = null;

                FetchingResultDates.Clear();
                FetchingResultValues.Clear();

                ShowGenericError("No results for calculation", "Keine Ergebnisse aus Berechnung");
            }
            else
            {
                GeneralValueFetchingResult = fetchingResult;
                // The collections are cleared and refilled in place instead of being replaced, so
                // anything bound to these instances sees the new dates and values.
                FetchingResultDates.Clear();
                FetchingResultValues.Clear();
                foreach (var date in fetchingResult.Dates)
                    FetchingResultDates.Add(date);
                foreach (var value in fetchingResult.Values)
                    FetchingResultValues.Add(value);
            }
        }
        catch (Exception ex)
        {
            // Any exception from the run becomes a notification instead of leaving the command.
            ShowGenericError("Executing formula: " + ex.Message, "Formel ausführen: " + ex.Message);
        }
        finally
        {
            // This runs on success, error and exception alike, so the token source is disposed and
            // the busy state is always ended.
            cancellationTokenSource.Dispose();

            var cancelFinishedMessage = new BusyMessage(false, "Executing formula");
            _Messenger.Send(cancelFinishedMessage);
        }
    }

    [RelayCommand]
    public void RemoveFormula(FormulaTemplate template)
    {
        // Removal is left to the provider, and no notification is shown either way.
        FormulaProvider.TryRemoveFormulaByTemplate(template);
    }

    [RelayCommand]
    public void RemoveSource(Tuple<string, string> source)
    {
        if (!VariableSources.Contains(source))
        {
            ShowGenericError("Failed to remove formula source", "Formel-Quelle entfernen fehlgeschlagen");
            return;
        }

        // Tuples are immutable, so the row at that index is replaced by one with the same variable
        // name and an empty source. Contains and IndexOf compare tuples by value, so the first row
        // equal to source is the one that is reset.
        VariableSources[VariableSources.IndexOf(source)] = Tuple.Create(source.Item1, "");
    }

    [RelayCommand]
    public void AddFormulaToEdit(FormulaTemplate template)
    {
        // EditFormula later writes the edited FormulaContent back to this remembered template.
        TemplateToEdit = template;
        FormulaContent = template.Formula;
    }

    [RelayCommand]
    public void EditFormula(FormulaTemplate template)
    {
        if (TemplateToEdit == null) return;
        // If the edited template is the selected one, the selection is replaced by a template
        // built from the new text. Through OnSelectedTemplateChanged, this resets the variable
        // rows to empty sources.
        if (SelectedTemplate == TemplateToEdit)
            SelectedTemplate = FormulaProvider.CreateAndValidateTemplate(FormulaContent, "");

        FormulaProvider.ChangeFormula(TemplateToEdit, FormulaContent);
        // Clearing the target makes further EditFormula calls do nothing until AddFormulaToEdit
        // picks a template again.
        TemplateToEdit = null!;
    }

    [RelayCommand]
    public void AddFormula()
    {
        // The current editor text is handed to the provider as a new formula; the editor content
        // is kept.
        FormulaProvider.AddFormula(FormulaContent);
    }

    public delegate void FormulaConfirmed(object sender, FormulaConfirmedEventArgs e);
    public event EventHandler InputCancelled;

    [RelayCommand]
    public void Cancel()
    {
        // Without a subscriber, cancelling does nothing.
        if (InputCancelled == null) return;
        InputCancelled(this, new EventArgs());
    }

    protected void InputConfirmedEvent(FormulaInstance instance)
    {
        if (InputConfirmed == null) return;
        InputConfirmed(this, new FormulaConfirmedEventArgs(instance));
    }

    public event FormulaConfirmed? InputConfirmed;

    [RelayCommand]
    public void Confirm()
    {
        if (SelectedTemplate == null) return;
        var formula = CreateFormulaInstance();
        if (formula == null) return;

        InputConfirmedEvent(formula);
    }

    /// <summary>
    /// Checks run in order (template selected, template free of errors, all sources filled, name
    /// set), and the first failing check shows its message and returns null.
    /// </summary>
    private FormulaInstance? CreateFormulaInstance()
    {
        if (SelectedTemplate == null)
        {
            ShowGenericError("No template is selected", "Keine Vorlage ist ausgewählt");
            return null;
        }
        if (SelectedTemplate.HasError)
        {
            ShowGenericError("This formula contains errors", "Diese Formel enthält Fehler");
            return null;
        }
        if (VariableSources.Any(x => x.Item2.IsNullOrEmpty()))
        {
            ShowGenericError("Variables contain empty sources", "Variablen haben leere Quellen");
            return null;
        }
        if (FormulaName.IsNullOrEmpty())
        {
            ShowGenericError("No formula name set", "Es ist kein Formel-Name gesetzt");
            return null;
        }

        return new FormulaInstance(
                    FormulaName,
                    SelectedTemplate,
                    MatchOnlyOnExistingValues,
                    ValueMatchingType,
                    VariableSources.Select(x => x.Item2).ToList());
    }

    private void ShowGenericError(string english, string german)
    {
        // Any language other than English gets the German text. The header is left empty because
        // the notification is headerless.
        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowError("", english, TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowError("", german, TextNotificationArgs.Headerless);
    }
    private void ShowGenericSuccess(string english, string german)
    {
        if (AppSettings.Language == AppLanguage.English)
        {
            NotificationService?.ShowSuccess("", english, TextNotificationArgs.Headerless);
        }
        else
            NotificationService?.ShowSuccess("", german, TextNotificationArgs.Headerless);
    }
}
