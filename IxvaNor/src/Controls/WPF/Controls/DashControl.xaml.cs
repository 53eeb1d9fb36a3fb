/*
 * Hosts an editable dashboard grid whose view model comes from DataContext. Palette borders and
 * data-config text blocks start WPF drags, DragOver snaps a preview to 100-pixel cells, and Drop
 * passes elements or data configs to the view model. Handlers are attached in OnApplyTemplate, and
 * any absent part leaves its handler unattached. A dragged element sits in the preview grid during
 * the drag and is added at the preview's margin afterwards, unless DashGrid_Drop already placed
 * it, which _DropHandledBySelf records. A dropped data config opens a description popup, and three
 * fields carry it to the confirm button.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using IxvaNor.Controls.WPF.Controls.DashboardElements;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Controls.WPF.ViewModels;
using IxvaNor.Library.Interfaces;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media.TextFormatting;
using HandyControl.Data;
using SiMon_Classes;
using SiMon_Common.Extensions;
using System.CodeDom.Compiler;
using System.Runtime.Versioning;
using System.Text.Json.Serialization;
namespace IxvaNor.Controls.WPF.Controls
{
    [TemplatePart(Name = "PART_DashGrid", Type = typeof(Grid))]
    [TemplatePart(Name = "PART_DragPreviewGrid", Type = typeof(Grid))]
    [TemplatePart(Name = "PART_ScrollViewer", Type = typeof(HandyControl.Controls.ScrollViewer))]
    [TemplatePart(Name = "PART_ScrollViewer2", Type = typeof(ScrollViewer))]
    [TemplatePart(Name = "PART_DragThumb", Type = typeof(Thumb))]
    [TemplatePart(Name = "PART_ConfirmDescritpionButton", Type = typeof(Button))]
    [TemplatePart(Name = "PART_ContentControl", Type = typeof(ContentControl))]
    [TemplatePart(Name = "PART_PieChartBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_ValueGaugeBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_PortionsGaugeBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_ValueDisplayBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_ToggleSwitchBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_ValueChangeListBorder", Type = typeof(Border))]
    [TemplatePart(Name = "PART_SimpleDiagramBorder", Type = typeof(Border))]
    public partial class DashControl : UserControl
    {
        /// <summary>
        /// Set when DashGrid_Drop has already placed the element. The code
        /// after DoDragDrop and DashboardElement_DragginElementFinished then clears it and returns,
        /// so the element is not added a second time.
        /// </summary>
        private bool _DropHandledBySelf = false;
        private Grid? _DashGrid;
        /// <summary>
        /// _DragPreviewGrid holds the element being dragged. Its margin is the snapped top-left
        /// corner that becomes the add position once a drag ends without a drop.
        /// </summary>
        private Grid? _DragPreviewGrid;
        private ContentControl? _ContentControl;

        /// <summary>
        /// Pending state from a data-config drop, read by ConfirmButton_Click: the element under
        /// the drop point (null means a new element is created), the config, and the drop point in
        /// ColumnRowGrid coordinates.
        /// </summary>
        private IDashboardElement? _ElementToAddTo = null;
        private clsDataKonfig? _DkToAdd = null;
        private Point? _Position = null;
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _DashGrid = GetTemplateChild("PART_DashGrid") as Grid;
            if (_DashGrid != null)
            {
                _DashGrid.SizeChanged += DashGrid_SizeChanged;
                _DashGrid.Drop += DashGrid_Drop;
                _DashGrid.DragOver += DashGrid_DragOver;
            }

            if (GetTemplateChild("PART_ConfirmDescritpionButton") is Button btn)
                btn.Click += ConfirmButton_Click;

            _ContentControl = GetTemplateChild("PART_ContentControl") as ContentControl;
            if (_ContentControl != null)
                _ContentControl.PreviewMouseWheel += ContentControl_PreviewMouseWheel;
            _DragPreviewGrid = GetTemplateChild("PART_DragPreviewGrid") as Grid;

            if (GetTemplateChild("PART_ScrollViewer") is HandyControl.Controls.ScrollViewer scrollviewer)
            {
                scrollviewer.MouseMove += ScrollViewer_MouseMove;
                scrollviewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;
            }
            if (GetTemplateChild("PART_ScrollViewerDKs") is ScrollViewer defualtScrollviewer)
            {
                defualtScrollviewer.PreviewMouseWheel += ScrollViewer_PreviewMouseWheel;
            }


            if (GetTemplateChild("PART_DragThumb") is Thumb thumb)
                thumb.DragDelta += DragThumb_DragDelta;

            if (GetTemplateChild("PART_AnnotationBorder") is Border annotationBorder)
                annotationBorder.MouseMove += AnnotationBorder_MouseMove;
            if (GetTemplateChild("PART_PieChartBorder") is Border pieChartBorder)
                pieChartBorder.MouseMove += PieChartBorder_MouseMove;
            if (GetTemplateChild("PART_ValueGaugeBorder") is Border valueGaugeBorder)
                valueGaugeBorder.MouseMove += ValueGaugeBorder_MouseMove;
            if (GetTemplateChild("PART_PortionsGaugeBorder") is Border portionsGaugeBorder)
                portionsGaugeBorder.MouseMove += PortionsGaugeBorder_MouseMove;
            if (GetTemplateChild("PART_ValueDisplayBorder") is Border valueDisplayBorder)
                valueDisplayBorder.MouseMove += ValueDisplayBorder_MouseMove;
            if (GetTemplateChild("PART_ToggleSwitchBorder") is Border toggleSwitchBorder)
                toggleSwitchBorder.MouseMove += ToggleSwitchBorder_MouseMove;
            if (GetTemplateChild("PART_ValueChangeListBorder") is Border valueChangeListBorder)
                valueChangeListBorder.MouseMove += ValueChangeListBorder_MouseMove;
            if (GetTemplateChild("PART_SimpleDiagramBorder") is Border simpleDiagramBorder)
                simpleDiagramBorder.MouseMove += SimpleDiagramBorder_MouseMove;
        }

        /// <summary>
        /// Scrolls the ScrollViewer hosted as content by the wheel delta. At the top with the wheel
        /// turning up, or at the bottom with it turning down, the event is re-raised as MouseWheel
        /// on this control so an enclosing scroller can take over.
        /// </summary>
        private void ContentControl_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            var scroll = _ContentControl?.Content as ScrollViewer;
            if (scroll == null) return;

            // Delta > 0 means wheel up. The bottom test checks the distance between VerticalOffset
            // and ScrollableHeight with IsZero instead of exact equality.
            if ((e.Delta > 0 && scroll.VerticalOffset.IsZero()) || (e.Delta < 0 && (Math.Abs(scroll.VerticalOffset - scroll.ScrollableHeight)).IsZero()))
            {
                // Marking the original handled and raising a fresh MouseWheel from this control
                // lets it bubble to ancestors instead of being consumed by the inner scroller.
                e.Handled = true;
                var mouseWheelEvent = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
                {
                    RoutedEvent = MouseWheelEvent,
                    Source = sender
                };
                // Weiterleiten an das ScrollViewer
                RaiseEvent(mouseWheelEvent);
            }
            else
            {
                // One notch up (Delta 120) lowers the offset by 120; one notch down (-120) raises
                // it by 120.
                scroll.ScrollToVerticalOffset(scroll.VerticalOffset - e.Delta);
                e.Handled = true;
            }
            return;
        }

        /// <summary>
        /// Keeps the preview grid under the pointer while an element is dragged over the dash grid.
        /// Any payload that is not a dashboard element hides and empties the preview.
        /// </summary>
        private async void DashGrid_DragOver(object sender, DragEventArgs e)
        {
            if (_DragPreviewGrid == null || DataContext is not DashControlViewModel vm) return;

            object? droppedData;

            // Each element type is stored under its own format, so the chain tries them in turn. A
            // clsDataKonfig drag matches none of them and falls into the hide branch.
            droppedData = e.Data.GetData(typeof(Controls.DashboardElements.AnnotationControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.PieChartControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.PortionsGaugeControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.SingleValueDisplayControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ValueChangesListControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.SimpleDiagramControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ValueGaugeControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ToggleSwitchControl));

            if (droppedData is not BaseDashboardElement dashboardElement)
            {
                _DragPreviewGrid.Visibility = Visibility.Hidden;
                _DragPreviewGrid.Children.Clear();
                return;
            }
            // Removing before adding keeps exactly one subscription, even though DragOver fires
            // many times during one drag.
            dashboardElement.DragginElementFinished -= DashboardElement_DragginElementFinished;
            dashboardElement.DragginElementFinished += DashboardElement_DragginElementFinished;
            // Runs on every DragOver event, not only the first, so RemoveElement is called
            // repeatedly for the same element during one drag.
            await vm.RemoveElement(dashboardElement, false);
            var point = e.GetPosition(vm.ColumnRowScrollViewer);
            // A position of exactly (0,0) is skipped, leaving the preview where it was.
            if (point.X.IsZero() && point.Y.IsZero()) return;
            // Snaps to a 100-pixel cell with the pointer about half a cell inside it. X = 260
            // gives 210/100 = 2.1, rounded to 2, so the margin is 200. Math.Round rounds midpoints
            // to even: X = 300 gives 2.5 → 2 → 200, while X = 400 gives 3.5 → 4 → 400.
            double leftMargin = Math.Round((point.X - 50) / 100, 0) * 100;
            double topMargin = Math.Round((point.Y - 50) / 100, 0) * 100;

            _DragPreviewGrid.Margin = new Thickness(leftMargin, topMargin, 0, 0);
            // Element sizes are in cells, so a 2 × 3 element gives a 200 × 300 preview.
            _DragPreviewGrid.Width = dashboardElement.ElementWidth * 100;
            _DragPreviewGrid.Height = dashboardElement.ElementHeight * 100;

            _DragPreviewGrid.Visibility = Visibility.Visible;
            // Palette drags already put their element here in DoDragAndDrop. Only an element
            // coming from the dashboard is detached from its old parent and moved in, once per
            // drag.
            if (_DragPreviewGrid.Children.Count == 0)
            {
                dashboardElement.RemoveFromParent();
                _DragPreviewGrid.Children.Add(dashboardElement);
            }
        }

        /// <summary>
        /// Runs when a dragged element reports the end of its drag. It unsubscribes first, so a
        /// later drag has to register again in DragOver.
        /// </summary>
        private async void DashboardElement_DragginElementFinished(object? sender, EventArgs e)
        {
            if (sender is not BaseDashboardElement dashboardElement || DataContext is not DashControlViewModel vm || _DragPreviewGrid == null) return;
            dashboardElement.DragginElementFinished -= DashboardElement_DragginElementFinished;

            // DashGrid_Drop has already added the element, so only the flag is reset.
            if (_DropHandledBySelf)
            {
                _DropHandledBySelf = false;
                return;
            }

            // If the element is no longer in the preview grid, nothing is placed and the view
            // model regenerates instead.
            if (!_DragPreviewGrid.Children.Contains(dashboardElement))
            {
                await vm.Regenerating(true);
                return;
            }

            _DragPreviewGrid.Children.Clear();

            // Adds the element at the preview grid's margin, which is the last cell snapped in
            // DragOver, then rebuilds the columns and rows.
            await vm.AddDashboardElement(dashboardElement, new Point(_DragPreviewGrid.Margin.Left, _DragPreviewGrid.Margin.Top));
            await vm.RegenerateColumnsAndRows(_DragPreviewGrid);
        }

        
        /// <summary>
        /// Each palette border starts a drag only while the left button is held. It creates a fresh
        /// element of its own kind with services from the view model; moving over a border without
        /// pressing does nothing.
        /// </summary>
        private async void SimpleDiagramBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new SimpleDiagramControl(vm.NotificationService, vm.Websocket, vm.Messenger), vm);
        }
        private async void ValueChangeListBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new ValueChangesListControl(vm.NotificationService, vm.Websocket, vm.Messenger), vm);
        }
        private async void ToggleSwitchBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new ToggleSwitchControl(vm.NotificationService, vm.Messenger), vm);
        }
        private async void ValueDisplayBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new SingleValueDisplayControl(vm.NotificationService, vm.Messenger), vm);
        }
        private async void PortionsGaugeBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new PortionsGaugeControl(vm.NotificationService, vm.Messenger), vm);
        }
        private async void ValueGaugeBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new ValueGaugeControl(vm.NotificationService, vm.Messenger), vm);
        }
        private async void PieChartBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new PieChartControl(vm.NotificationService, vm.Messenger), vm);
        }
        private async void AnnotationBorder_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || DataContext is not DashControlViewModel vm) return;
            await DoDragAndDrop(sender, new AnnotationControl(vm.NotificationService, vm.Messenger, false), vm);
        }

        /// <summary>
        /// Parks the new element in the preview grid, sized in 100-pixel cells, and runs a move
        /// drag from the palette border. DragDrop.DoDragDrop blocks until the drag ends, so the
        /// code after it runs once per drag.
        /// </summary>
        private async Task DoDragAndDrop(object sender, BaseDashboardElement dashboardElement, DashControlViewModel vm)
        {
            if (sender is not DependencyObject dependencyObject || _DragPreviewGrid == null || dashboardElement is not UserControl userControl) return;

            _DragPreviewGrid.Children.Add(userControl);

            _DragPreviewGrid.Width = dashboardElement.ElementWidth * 100;
            _DragPreviewGrid.Height = dashboardElement.ElementHeight * 100;

            DragDrop.DoDragDrop(dependencyObject, dashboardElement, DragDropEffects.Move); // = Drag and drop starten

            // If DashGrid_Drop placed the element, the flag is reset and nothing more is done.
            // Otherwise the element is added at the preview margin left by DragOver.
            if (_DropHandledBySelf)
            {
                _DropHandledBySelf = false;
                return;
            }

            _DragPreviewGrid.Children.Clear();

            await vm.AddDashboardElement(dashboardElement, new Point(_DragPreviewGrid.Margin.Left, _DragPreviewGrid.Margin.Top));
            await vm.RegenerateColumnsAndRows(_DragPreviewGrid);
        }

        /// <summary>
        /// Leaves MouseMove unhandled so it keeps routing past the scroll viewer.
        /// </summary>
        private void ScrollViewer_MouseMove(object sender, MouseEventArgs e)
        {
            e.Handled = false;
        }

        /// <summary>
        /// Uses the same edge logic as ContentControl_PreviewMouseWheel, but on whichever scroll
        /// viewer raised the event. A sender that is not a WPF ScrollViewer is ignored.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            if (sender is not ScrollViewer scroll) return;

            if ((e.Delta > 0 && scroll.VerticalOffset.IsZero()) || (e.Delta < 0 && (Math.Abs(scroll.VerticalOffset - scroll.ScrollableHeight)).IsZero()))
            {
                e.Handled = true;
                var mouseWheelEvent = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
                {
                    RoutedEvent = MouseWheelEvent,
                    Source = sender
                };
                // Weiterleiten an das ScrollViewer
                RaiseEvent(mouseWheelEvent);
            }
            else
            {
                scroll.ScrollToVerticalOffset(scroll.VerticalOffset - e.Delta);
                e.Handled = true;
            }
            return;

        }

        /// <summary>
        /// Clears the preview, then handles two payload kinds. A dashboard element is added at the
        /// drop point and _DropHandledBySelf stops the post-drag code from adding it again. A
        /// clsDataKonfig is only recorded, and the description popup opens prefilled with its
        /// sName, leaving the actual add to ConfirmButton_Click.
        /// </summary>
        private async void DashGrid_Drop(object sender, DragEventArgs e)
        {
            if (DataContext is not DashControlViewModel vm || _DragPreviewGrid == null) return;
            _DragPreviewGrid.Children.Clear();

            object? droppedData;

            droppedData = e.Data.GetData(typeof(Controls.DashboardElements.AnnotationControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.PieChartControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.PortionsGaugeControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.SingleValueDisplayControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ValueChangesListControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.SimpleDiagramControl));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ValueGaugeControl));
            droppedData ??= e.Data.GetData(typeof(clsDataKonfig));
            droppedData ??= e.Data.GetData(typeof(Controls.DashboardElements.ToggleSwitchControl));

            if (droppedData is IDashboardElement dashboardElement)
            {
                await vm.AddDashboardElement(dashboardElement, e.GetPosition(vm.ColumnRowGrid));
                await vm.RegenerateColumnsAndRows(_DragPreviewGrid);
                _DropHandledBySelf = true;
            }
            else if (droppedData is clsDataKonfig dk)
            {
                var point = e.GetPosition(vm.ColumnRowGrid);
                // This is null when no element lies under the point; confirming then creates a new
                // element.
                _ElementToAddTo = vm.CheckIfElementIsUnderPosition(point);
                _DkToAdd = dk;
                _Position = point;
                vm.DescriptionForDK = dk.sName;
                vm.DescriptionInputPopUpOpen = true;
            }
        }

        private async void ConfirmButton_Click(object sender, RoutedEventArgs e)
        {
            // Does nothing unless a data-config drop left both a config and a position.
            if (DataContext is not DashControlViewModel vm || _DkToAdd == null || _Position == null) return;

            vm.DescriptionInputPopUpOpen = false;
            string? description = null;

            // The popup was prefilled with sName, so unchanged text passes null as the
            // description; only edited text is passed on.
            if (vm.DescriptionForDK != _DkToAdd.sName)
                description = vm.DescriptionForDK;


            // A config dropped onto an existing element is added to that element, followed by a
            // regenerate, and nothing new is created.
            if (_ElementToAddTo != null)
            {
                await _ElementToAddTo.AddDataKonfig(_DkToAdd, description);
                await vm.Regenerating(true);
                return;
            }

            BaseDashboardElement element;

            // Bool configs become a ToggleSwitchControl; every other valuetyp becomes a
            // SingleValueDisplayControl.
            if (_DkToAdd.valuetyp == clsDataKonfig.DataKonfigTyp._Bool)
            {
                element = new ToggleSwitchControl(vm.NotificationService, vm.Messenger);
            }
            else
            {
                element = new SingleValueDisplayControl(vm.NotificationService, vm.Messenger);
            }
            await element.AddDataKonfig(_DkToAdd, description);
            await vm.AddDashboardElement(element, _Position.Value);
            _DropHandledBySelf = false;
        }

        private async void DashGrid_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (DataContext is not DashControlViewModel vm) return;
            // Rebuilds the columns and rows for the new height, truncated to int, so 412.7 becomes
            // 412.
            await vm.RegenerateColumnsAndRows(_DragPreviewGrid, (int)e.NewSize.Height);
        }

       
        /// <summary>
        /// Resizes the dash grid in whole 100-pixel steps: a change of at least 55 pixels in either
        /// direction moves one step. With Height 300, a VerticalChange of +60 gives 400, -60 gives
        /// 200 and +30 leaves 300. A change that would make the height negative is ignored, and
        /// stepping down needs at least one whole row.
        /// </summary>
        private void DragThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            if (_DashGrid == null) return;
            double newHeight = _DashGrid.Height + e.VerticalChange;
            if (newHeight < 0) return;
            // Truncation means a height of 350 steps to 400 or to 200.
            int intHeight = (int)(_DashGrid.Height / 100);
            double offset = 55;
            var diff = (newHeight - _DashGrid.Height);
            if (diff >= offset)
                _DashGrid.Height = (intHeight + 1) * 100;
            else if (diff <= -offset && intHeight > 0)
                _DashGrid.Height = (intHeight - 1) * 100;
        }

        /// <summary>
        /// The RelayCommand attribute has the toolkit generate a DKMouseMoveEventCommand wrapping
        /// this method. It starts a move drag of the clsDataKonfig bound to the TextBlock under the
        /// pointer. StartDragginFromSelf and StopDragginFromSelf bracket the blocking DoDragDrop,
        /// so the stop call runs only after the drop or cancel.
        /// </summary>
        [RelayCommand]
        private void DKMouseMoveEvent(MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed) return;
            // Only a drag that starts on a TextBlock whose DataContext is a clsDataKonfig goes
            // ahead.
            if (e.Source is not TextBlock tbk) return;
            if (DataContext is not DashControlViewModel vm) return;
            var dk = tbk.DataContext as clsDataKonfig;
            if (dk == null) return;

            vm.StartDragginFromSelf(dk);
            DragDrop.DoDragDrop(tbk, dk, DragDropEffects.Move); // = Drag and drop starten
            vm.StopDragginFromSelf();
        }
    }
}
