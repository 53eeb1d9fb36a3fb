/*
 * Holds a check-box state and a text value, each raising change notifications for WPF binding.
 */
using System.Windows;
using System.Windows.Controls;

using CommunityToolkit.Mvvm.ComponentModel;


namespace IxvaNor.Controls.WPF.ViewModels;

/// <summary>
/// Content view-model.
/// </summary>
internal partial class ContentViewModel : ObservableObject
    {
    /// <summary>
    /// The toolkit generates a CheckBoxChecked property from this field, which starts unchecked.
    /// </summary>
    [ObservableProperty]
    private bool _CheckBoxChecked = false;

    [ObservableProperty]
    private string _Text = "";

    #region Constructor

    public ContentViewModel() : base()
        {
        }

    #endregion // Constructor
    }
