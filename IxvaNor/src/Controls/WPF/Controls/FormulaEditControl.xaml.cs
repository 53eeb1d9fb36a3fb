/*
 * Code-behind for a floating formula editor driven by a FormulaEditViewModel in DataContext. The
 * panel moves through a TranslateTransform that starts at (100, 100) and is dragged by its title
 * TextBlock under mouse capture. Configuration items dropped on the border fill empty formula
 * variables, and double-clicking a template button selects that template and slides the inner grid
 * left. A ComboBox maps its selected index straight onto the view model's ValueMatchingType.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Application = System.Windows.Application;
using SiMon_Classes;
using IxvaNor.Library.ViewModels;
using IxvaNor.Library.Services;

namespace IxvaNor.Controls.WPF.Controls;

public partial class FormulaEditControl : UserControl
{
  private Point _ClickPosition;
  private bool _IsDragging = false;

  public FormulaEditControl()
  {
    InitializeComponent();

    if (RenderTransform is not TranslateTransform transform)
    {
      transform = new TranslateTransform();
      RenderTransform = transform;
    }
    transform.X = 100;
    transform.Y = 100;
  }

  /// <summary>
  /// DragLeave and DragOver switch the highlight border between a dimmed 0.6 and a bright 0.9
  /// opacity.
  /// </summary>
  private void Border_DragLeave(object sender, DragEventArgs e)
  {
    if (DataContext is not FormulaEditViewModel viewModel) return;
    viewModel.HighlightBorderOpacity = 0.6;
  }

  private void Border_DragOver(object sender, DragEventArgs e)
  {
    if (DataContext is not FormulaEditViewModel viewModel) return;

    e.Effects = DragDropEffects.Move;
    viewModel.HighlightBorderOpacity = 0.9;
  }

  /// <summary>
  /// Accepts only clsDataKonfig data. Each drop fills just the first variable whose name is an
  /// empty string, replacing that tuple with one holding the same variable and the item's sName;
  /// when no slot is empty, nothing changes.
  /// </summary>
  private void Border_Drop(object sender, DragEventArgs e)
  {
    var data = e.Data.GetData(typeof(clsDataKonfig));
    if (data is not clsDataKonfig clsDataKonfig) return;
    if (DataContext is not FormulaEditViewModel viewModel) return;

    if (viewModel.SelectedTemplate != null && !viewModel.VariableSources.IsNullOrEmpty())
    {
      var emptyVariablesList = viewModel.VariableSources.Where(x => x.Item2 == "");
      if (emptyVariablesList.Any()) viewModel.VariableSources[viewModel.VariableSources.IndexOf(emptyVariablesList.First())] = Tuple.Create(emptyVariablesList.First().Item1, clsDataKonfig.sName);
    }
    e.Handled = true;
  }

  private void Button_MouseDoubleClick(object sender, MouseButtonEventArgs e)
  {
    if (DataContext is not FormulaEditViewModel viewModel) return;
    if (sender is not Button button || button.DataContext is not FormulaTemplate formulaTemplate) return;

    viewModel.SelectedTemplate = formulaTemplate;

    // Animates MarginGrid's left margin from 0 to -395 over 0.3 seconds. The target is found by
    // name, so Begin(this) resolves MarginGrid in this control's name scope.
    var storyboard = new Storyboard();
    var twoThicknessKeyframeMarginAnimation = new ThicknessAnimationUsingKeyFrames { Duration = TimeSpan.FromSeconds(0.3) };
    twoThicknessKeyframeMarginAnimation.KeyFrames.Add(new SplineThicknessKeyFrame(new Thickness(0, 0, 0, 0), KeyTime.FromTimeSpan(TimeSpan.FromSeconds(0))));
    twoThicknessKeyframeMarginAnimation.KeyFrames.Add(new SplineThicknessKeyFrame(new Thickness(-395, 0, 0, 0), KeyTime.FromTimeSpan(TimeSpan.FromSeconds(0.3))));

    Storyboard.SetTargetName(twoThicknessKeyframeMarginAnimation, MarginGrid.Name);
    Storyboard.SetTargetProperty(twoThicknessKeyframeMarginAnimation, new PropertyPath(MarginProperty));

    storyboard.Children.Add(twoThicknessKeyframeMarginAnimation);
    storyboard.Begin(this);
  }

  private void Button_Click(object sender, RoutedEventArgs e)
  {
    // Hides the editor without removing it, so its view model state is still there when it is
    // shown again.
    Visibility = Visibility.Collapsed;
  }

  private void TextBlock_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
  {
    _IsDragging = true;
    // Stored relative to this control, so later moves keep the grab point under the cursor.
    _ClickPosition = e.GetPosition(this);
    Mouse.Capture((UIElement)sender);
  }

  private void UserControl_MouseMove(object sender, MouseEventArgs e)
  {
    if (!_IsDragging) return;
    var mousePosition = e.GetPosition(Parent as UIElement);

    if (RenderTransform is not TranslateTransform transform)
    {
      transform = new TranslateTransform();
      RenderTransform = transform;
    }

    // Offset is the pointer position in the parent minus the grab point, clamped to X ≥ 0 and Y ≥
    // 30: a grab at (20, 10) with the pointer at (50, 25) gives (30, 15), which becomes (30, 30).
    transform.X = mousePosition.X - _ClickPosition.X;
    transform.Y = mousePosition.Y - _ClickPosition.Y;

    if (transform.X < 0) transform.X = 0;
    if (transform.Y < 30) transform.Y = 30;
  }

  private void UserControl_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
  {
    _IsDragging = false;
    Mouse.Capture(null);
  }

  private void ComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
  {
    if (DataContext is not FormulaEditViewModel viewModel || sender is not ComboBox comboBox) return;
    if (comboBox.SelectedIndex < 0) return;
    // The index is cast straight to the enum, so the ComboBox items must be in the enum's order;
    // index -1 (no selection) is ignored.
    viewModel.ValueMatchingType = (Library.Models.Enums.ValueMatchingType)comboBox.SelectedIndex;
  }

  private void ComboBox_Loaded(object sender, RoutedEventArgs e)
  {
    if (DataContext is not FormulaEditViewModel viewModel || sender is not ComboBox comboBox) return;

    // Shows the view model's current value on load, using the same index-to-enum mapping as the
    // selection handler.
    comboBox.SelectedIndex = (int)viewModel.ValueMatchingType;
  }

  private void DataSourceItemsControl_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
  {
    if (e.OriginalSource is not TextBlock textBlock) return;
    var data = textBlock?.DataContext;
    if (data == null) return;
    // The dragged text is darkened for the drag and reset to transparent when the drag ends.
    textBlock.Background = Brushes.Black;
    DragDrop.DoDragDrop(DataSourceItemsControl, data, DragDropEffects.Move);
    textBlock.Background = Brushes.Transparent;
  }

  private void DataSourceItemsControl_Drop(object sender, DragEventArgs e)
  {
    if (e.OriginalSource is not TextBlock textBlock) return;
    // Resets the background of the TextBlock that receives a drop inside the items control.
    textBlock.Background = Brushes.Transparent;
  }
}
