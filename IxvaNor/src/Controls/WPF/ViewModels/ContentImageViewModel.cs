/*
 * Holds one bindable text value for a WPF view, starting as an empty string.
 */
using System.Windows;

using CommunityToolkit.Mvvm.ComponentModel;

namespace IxvaNor.Controls.WPF.ViewModels;

/// <summary>
/// ContentImage view-model.
/// </summary>
internal partial class ContentImageViewModel : ObservableObject
    {
    /// <summary>
    /// The toolkit generates a public Text property from this field that raises change
    /// notifications.
    /// </summary>
    [ObservableProperty]
    private string _Text = "";

    #region Constructor

    public ContentImageViewModel() : base()
        {
        }

    #endregion // Constructor
    }
