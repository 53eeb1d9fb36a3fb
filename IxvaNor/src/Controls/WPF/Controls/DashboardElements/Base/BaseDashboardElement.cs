/*
 * An abstract WPF user control for dashboard tiles that keeps a list of data configurations and
 * redraws itself through the abstract Regenerate when that list changes or any entry reports a
 * value change. In edit mode it turns mouse input into either a drag-and-drop of the whole element
 * or a stepwise resize. Moving the pointer within five pixels of an edge picks a resize direction
 * and cursor; pressing there starts a resize and captures the mouse; pressing anywhere else and
 * moving starts DoDragDrop instead. Resize steps are reported through Resized with the proposed
 * size. Cleanup detaches the ValueChanged handlers that AddDataKonfig subscribes.
 */
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using IxvaNor.Library;
using IxvaNor.Library.Events;
using IxvaNor.Library.Events.Handler;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Models.Messages;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements.Base
{
    public abstract class BaseDashboardElement : UserControl, IDashboardElement
    {
        #region Props

        /// <summary>
        /// Width of the edge band, measured inward from the control's own bounds, in which
        /// GetResizeDirection reports an edge.
        /// </summary>
        private const int _EdgeThickness = 5;
        /// <summary>
        /// Pointer position in parent coordinates, set when a resize starts and moved along an axis
        /// only after a step on that axis is accepted; ResizeControl measures the drag from here.
        /// </summary>
        private Point _LastMousePosition;

        // properties
        public IMessenger Messenger { get; set; }
        public SiMon_Common.Services.Notifications.INotificationManagerService? NotificationService { get; set; }

        /// <summary>
        /// Size in the units bounded by the Min/Max properties; this class never assigns it, so a
        /// step changes it only if a Resized handler or other code updates it.
        /// </summary>
        public int ElementWidth { get; set; }
        public int ElementHeight { get; set; }
        public bool AllowResize { get; set; } = true;

        /// <summary>
        /// The limits are inclusive: with the defaults, TryResizeHorizontally accepts a new width
        /// of 1, 2 or 3 only.
        /// </summary>
        public int MinElementWidth { get; set; } = 1;
        public int MaxElementWidth { get; set; } = 3;
        public int MinElementHeight { get; set; } = 1;
        public int MaxElementHeight { get; set; } = 3;
        public int VerticalPosition { get; set; }
        public int HorizontalPosition { get; set; }
        /// <summary>
        /// Gates edge detection, resizing, dragging and the double-click message; it defaults to
        /// true.
        /// </summary>
        public bool IsEditMode { get; set; } = true;
        public string Text { get; set; } = "";
        /// <summary>
        /// Change this list through AddDataKonfig and RemoveDataKonfig so that ValueChanged
        /// subscriptions and descriptions stay in step with it.
        /// </summary>
        public ObservableCollection<clsDataKonfig> DataKonfigs { get; } = new();
        /// <summary>
        /// Keyed by sName; because AddDataKonfig uses TryAdd, the first description stored for an
        /// sName is kept.
        /// </summary>
        public Dictionary<string, string> SNameToDescriptionMapper { get; set; } = new();

        // private fields
        private bool _IsResizing = false;
        /// <summary>
        /// Updated on every mouse move that is not part of a resize, and frozen while a resize is
        /// in progress.
        /// </summary>
        private ResizeDirection _ResizeDirection = ResizeDirection.None;
        public IAsyncRelayCommand<clsDataKonfig> RemoveDataKonfigCommand { get; }


        #endregion
        
        #region Function


        /// <summary>
        /// Wires all mouse, drag and load handlers. The MouseLeave handler keeps the cursor
        /// override while resizing, so the resize cursor stays while the pointer is outside the
        /// element.
        /// </summary>
        protected BaseDashboardElement()
        {
            MouseDoubleClick += BaseDashboardElement_MouseDoubleClick;
            AllowDrop = true;
            Loaded += BaseDashboardElement_Loaded;            
            DragOver += BaseDashboardElement_DragOver;
            DragLeave += BaseDashboardElement_DragLeave;
            MouseMove += BaseDashboardElement_MouseMove;
            MouseLeave += (s, e) => { if (!_IsResizing) Mouse.OverrideCursor = null; };
            MouseLeftButtonUp += BaseDashboardElement_MouseLeftButtonUp;
            MouseLeftButtonDown += BaseDashboardElement_MouseLeftButtonDown;

            RemoveDataKonfigCommand = new AsyncRelayCommand<clsDataKonfig>(RemoveDataKonfig);
        }
        

        //DataKonfigs
        protected virtual async void ValueChanged(object? sender, PropertyChangedEventArgs e)
        {
            // Bridges the entry's change event to the asynchronous Regenerate, so any single entry
            // changing redraws the whole element.
            await Regenerate();
        }

        public virtual async Task AddDataKonfig(clsDataKonfig? dk, string? description = null)
        {
            // A duplicate shows an error in English or German depending on AppSettings.Language
            // and leaves the list, mapper and subscriptions untouched.
            if (DataKonfigs.Contains(dk))
            {
                NotificationService?.ShowError("", AppSettings.Language == Library.Models.Enums.AppLanguage.English
                    ? "Dashboard element already contains " + dk.sName
                    : "Dashboard Element beinhaltet " + dk.sName + " bereits",
                    SiMon_Common.Services.Notifications.TextNotificationArgs.Headerless);
                return;
            }
            DataKonfigs.Add(dk);
            // A description is recorded only when one is passed.
            if (description is not null) 
                SNameToDescriptionMapper.TryAdd(dk.sName, description);
            dk.ValueChanged += ValueChanged;
            await Regenerate();
        }
        public virtual async Task RemoveDataKonfig(clsDataKonfig? dk)
        {
            // A null entry is ignored. An entry not in the list still gets its description
            // removed, its handler detached and a redraw.
            if (dk is null) return;
            DataKonfigs.Remove(dk);
            SNameToDescriptionMapper.Remove(dk.sName);
            dk.ValueChanged -= ValueChanged;
            await Regenerate();
        }
        /// <summary>
        /// Detaches handlers but leaves the list and mapper filled.
        /// </summary>
        public void Cleanup()
        {
            foreach (var dk in DataKonfigs)
                dk.ValueChanged -= ValueChanged;
        }

        public event ResizedHandler? Resized;
        public event EventHandler? DragginElementFinished;


        //events
        private void BaseDashboardElement_DragLeave(object sender, DragEventArgs e)
        {
            RemoveHighlight();
        }
        private void BaseDashboardElement_DragOver(object sender, DragEventArgs e)
        {
            Highlight();
        }
        private void BaseDashboardElement_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // A resize starts only if the last mouse move found an edge, resizing is allowed and
            // edit mode is on. The start point is taken relative to the parent, whose frame stays
            // fixed while this element changes size.
            if (!(_ResizeDirection != ResizeDirection.None && AllowResize) || !IsEditMode) return;
            _IsResizing = true;
            _LastMousePosition = e.GetPosition(Parent as UIElement);
            CaptureMouse();
        }
        private void BaseDashboardElement_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Ends the resize and releases the capture taken in the button-down handler.
            if (!AllowResize || !IsEditMode) return;
            _IsResizing = false;
            ReleaseMouseCapture();
        }
        private void BaseDashboardElement_MouseMove(object sender, MouseEventArgs e)
        {
            // Relative to the element itself, because edge detection compares against ActualWidth
            // and ActualHeight.
            var currentPos = e.GetPosition(this);
            if (!_IsResizing)
            {
                if (AllowResize && IsEditMode)
                {
                    _ResizeDirection = GetResizeDirection(currentPos);
                    // Sets the application-wide cursor override; the None direction maps to null,
                    // which clears it.
                    Mouse.OverrideCursor = GetCursorForDirection(_ResizeDirection);
                }
                if (e.LeftButton != MouseButtonState.Pressed || !IsEditMode) return;
                // DoDragDrop blocks until the drag ends, passing the element itself as data, so
                // DragginElementFinished fires only after the drop or cancel.
                DragDrop.DoDragDrop(this, this, DragDropEffects.Copy);
                DragginElementFinished?.Invoke(this, new());
            }
            else
            {
                var currentLocation = e.GetPosition(Parent as UIElement);
                // The offset since the last accepted step, so small moves accumulate until they
                // cross the threshold.
                var vector = currentLocation - _LastMousePosition;
                ResizeControl(vector, currentLocation);
            }
        }
        private async void BaseDashboardElement_Loaded(object sender, RoutedEventArgs e)
        {
            // Draws for the first time once the element is in the visual tree.
            await Regenerate();
        }
        private void BaseDashboardElement_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (!IsEditMode) return;
            // Only in edit mode; the panel is requested through the messenger, which may be unset.
            Messenger?.Send(new OpenDkPanelMessage(false));
        }



        // abstract functions - must be overridden in implementation
        /// <summary>
        /// Should contain the code for hghlighting the Control, should be called after DragOver event
        /// </summary>
        protected abstract void Highlight();
        /// <summary>
        /// Removes the highlight effect, should be called after DragLeave event
        /// </summary>
        protected abstract void RemoveHighlight();
        /// <summary>
        /// Should show a Control element, that shows that the Control can be removed
        /// </summary>
        public abstract void ShowHighlight();        
        /// <summary>
        /// Should hide the Control element, that shows that the Control can be removed
        /// </summary>
        public abstract void HideHighlight();
        /// <summary>
        /// Should regenerate apearence of the control
        /// </summary>
        public abstract Task Regenerate();


        // functions
        /// <summary>
        /// Removes the element from the parent element
        /// </summary>
        public void RemoveFromParent()
        {
            // Removes the element only when its direct visual parent is a Grid; otherwise it does
            // nothing.
            var parent = VisualTreeHelper.GetParent(this);
            if (parent is not Grid grid)
                return;
            grid.Children.Remove(this);
        }
        /// <summary>
        /// Checks if the element has a parent element causing the Element to unable to be placed in a Dashboard
        /// </summary>
        /// <returns>True when the Element has a Parent</returns>
        public bool HasParent()
        {
            var parent = VisualTreeHelper.GetParent(this);
            if (parent is null) return false;
            return true;
        }
        /// <summary>
        /// Resizes the element
        /// </summary>
        /// <param name="vector">direction and distance</param>
        /// <param name="currentPos">current distance to the origin</param>
        private void ResizeControl(Vector vector, Point currentPos)
        {
            // One step needs at least 100 units on an axis. Example: dragging the Right edge from
            // X 50 to 170 gives 120, which calls TryResizeHorizontally(Right, 1); if that
            // succeeds, the stored X becomes 170, and a further move to 260 (offset 90) does
            // nothing.
            bool x_move = Math.Abs(vector.X) >= 100,
                    y_move = Math.Abs(vector.Y) >= 100,
                    x_change = false,
                    y_change = false;
            if (!x_move && !y_move) return;
            if (x_move)
            {
                var x_sign = Math.Sign(vector.X);
                // Left-side edges invert the sign, so dragging left by 100 or more proposes a
                // wider element. Pure Top or Bottom edges ignore horizontal motion, and the
                // right-side corners use the Right branch.
                if (_ResizeDirection is ResizeDirection.Left or ResizeDirection.BottomLeft || 
                    _ResizeDirection == ResizeDirection.TopLeft)
                    x_change = TryResizeHorizontally(ResizeDirection.Left, -x_sign);
                else if (_ResizeDirection is not (ResizeDirection.Top or ResizeDirection.Bottom))
                    x_change = TryResizeHorizontally(ResizeDirection.Right, x_sign);
            }
            if (y_move)
            {
                var y_sign = Math.Sign(vector.Y);
                // Top edges invert the sign the same way; pure Left or Right edges ignore vertical
                // motion.
                if (_ResizeDirection is ResizeDirection.Top or ResizeDirection.TopRight || 
                    _ResizeDirection == ResizeDirection.TopLeft)
                    y_change = TryResizeVertically(ResizeDirection.Top, -y_sign);
                else if (_ResizeDirection is not (ResizeDirection.Left or ResizeDirection.Right))
                    y_change = TryResizeVertically(ResizeDirection.Bottom, y_sign);
            }
            // Only an axis whose step was accepted is rebased. A refused step, such as one at
            // MaxElementWidth, keeps the offset growing.
            if (y_change) _LastMousePosition.Y = currentPos.Y;
            if (x_change) _LastMousePosition.X = currentPos.X;
        }
        /// <summary>
        /// Tries to change the width of the element
        /// </summary>
        /// <param name="direction">Direction that gets added or substracted</param>
        /// <param name="amount">width that gets added or substracted</param>
        protected virtual bool TryResizeHorizontally(ResizeDirection direction, int amount = 1)
        {
            // The amount comes from Math.Sign, so it is -1, 0 or 1, and zero is no step. It
            // returns true after raising Resized with the proposed width, even though ElementWidth
            // itself is left unchanged here.
            if (amount == 0) return false;
            var newNum = ElementWidth + amount;
            if (newNum > MaxElementWidth || newNum < MinElementWidth) return false;
            Resized?.Invoke(this, new ResizeDashboardElementEventArgs(direction, newNum, this));
            return true;
        }
        /// <summary>
        /// Tries to change the height of the element
        /// </summary>
        /// <param name="direction">Direction that gets added or substracted</param>
        /// <param name="amount">height that gets added or substracted</param>
        protected virtual bool TryResizeVertically(ResizeDirection direction, int amount = 1)
        {
            // Same rules as the horizontal version, applied to ElementHeight and its limits.
            if (amount == 0) return false;
            var newNum = ElementHeight + amount;
            if (newNum > MaxElementHeight || newNum < MinElementHeight) return false;
            Resized?.Invoke(this, new ResizeDashboardElementEventArgs(direction, newNum, this));
            return true;
        }
        /// <summary>
        /// Gets the resize direction if the Mouse is at an edge
        /// </summary>
        /// <param name="pos">focused point</param>
        private ResizeDirection GetResizeDirection(Point pos)
        {
            // Corners are tested before sides. In a control 10 units wide or less, left and right
            // can both hold and the left case wins; with ActualWidth 200, X 197 counts as right.
            bool left = pos.X <= _EdgeThickness;
            bool right = pos.X >= ActualWidth - _EdgeThickness;
            bool top = pos.Y <= _EdgeThickness;
            bool bottom = pos.Y >= ActualHeight - _EdgeThickness;

            if (left && top) return ResizeDirection.TopLeft;
            if (right && top) return ResizeDirection.TopRight;
            if (left && bottom) return ResizeDirection.BottomLeft;
            if (right && bottom) return ResizeDirection.BottomRight;
            if (left) return ResizeDirection.Left;
            if (right) return ResizeDirection.Right;
            if (top) return ResizeDirection.Top;
            if (bottom) return ResizeDirection.Bottom;
            return ResizeDirection.None;
        }
        /// <summary>
        /// gets a mouse icon for the resize direction
        /// </summary>
        /// <param name="direction">Resize direction</param>
        private static Cursor? GetCursorForDirection(ResizeDirection direction)
        {
            // Opposite diagonals share a cursor. Any value outside the listed ones throws.
            return direction switch
            {
                ResizeDirection.Left => Cursors.SizeWE,
                ResizeDirection.Right => Cursors.SizeWE,
                ResizeDirection.Top => Cursors.SizeNS,
                ResizeDirection.Bottom => Cursors.SizeNS,
                ResizeDirection.TopLeft => Cursors.SizeNWSE,
                ResizeDirection.TopRight => Cursors.SizeNESW,
                ResizeDirection.BottomLeft => Cursors.SizeNESW,
                ResizeDirection.BottomRight => Cursors.SizeNWSE,
                ResizeDirection.None => null,
                _ => throw new ArgumentOutOfRangeException(nameof(direction)),
            };
        }
        #endregion
    }
}
