namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// The dialog service the applications register; its dialogs are those of IBasicDialogService.
/// </summary>
public interface ISimonDialogService : IBasicDialogService
{
}
