/*
 * Contract for an analysis view model: title, height, drag and first/last flags, pop-out state, a
 * language provider, and an asynchronous regeneration offered both as a method and as a command.
 */
using CommunityToolkit.Mvvm.Input;

using IxvaNor.Library.Models;

using System.Threading.Tasks;

namespace IxvaNor.Library.Interfaces;

public interface IAnalysationViewModel
{
    ILanguageProvider LanguageProvider { get; set; }
    bool DraggingActive { get; set; }

    bool IsNotLast { get; set; }
    bool IsNotFirst { get; set; }

    bool ShowInPopOut { get; set; }

    double Height { get; set; }

    string Title { get; set; }

    IAsyncRelayCommand<bool> RegeneratingCommand { get; }

    Task Regenerating(bool showNotification = true);
}
