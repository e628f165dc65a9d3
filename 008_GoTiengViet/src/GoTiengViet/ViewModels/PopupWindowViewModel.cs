/*
 * Drives the floating suggestion list. Open builds a WPF Popup whose content uses this object as
 * its data context. Show places it by the foreground window's text caret or at a saved spot, and
 * Hide and Close take it down. Navigation methods move SelectedItemIndex, which is clamped to the
 * item range. A pick by click or F-key hot key becomes an item index raised through IndexSelected.
 * IsExpanded switches the hot key list between 12 and 24 names, which also sets the page size for
 * PageUp and PageDown.
 */
#region

using System;
using System.Windows;
using System.Windows.Input;
using GoTiengViet.WPF.ViewModels;
using GoTiengViet.WPF.Views;
using VietnameseInput;
using MineLor;
using MineLor.Win32;
using MineLor.Wpf.Behaviors.Core;

#endregion

namespace GoTiengViet.ViewModels
{
    public sealed class PopupWindowViewModel : ViewModelBase, ISuggestionView
    {
        private bool isExpanded;
        private int selectedItemIndex;
        private bool isAtSavedLocation;
        private Rect lastCaretRect;
        private Point? savedPopupLocation;
        private System.Windows.Controls.Primitives.Popup suggestionPopup;
        private SuggestionWindowContent suggestionControl;
        private string[] hotKeys;
        private double opacity;
        private string[] items;
        private bool isAllowMoving;
        private SuggestionResultMode[] suggestionResultModes;
        private ICommand expandCollapseCommand;

        public PopupWindowViewModel()
        {
            Opacity = 1;
            UpdateHotKeys(false);
            SuggestionResultModes = new[]
                                    {
                                        new SuggestionResultMode(12),
                                        new SuggestionResultMode(24, "24 (khuyên)"),
                                        new SuggestionResultMode(0, "Tất cả"),
                                    };
            ExpandCollapseCommand = new Microsoft.Expression.Interactivity.Core.ActionCommand(ExpandCollapse);
        }

        /// <summary>
        /// Raised with an index into Items when a suggestion is picked by click or hot key; nothing
        /// is raised while no handler is attached.
        /// </summary>
        public event EventHandler<SuggestionIndexEventArgs> IndexSelected;

        public string[] HotKeys
        {
            get { return hotKeys; }
            private set
            {
                if (!Equals(hotKeys, value))
                {
                    hotKeys = value;
                    OnPropertyChanged("HotKeys");
                }
            }
        }

        [SettingMember]
        public bool IsExpanded
        {
            get { return isExpanded; }
            set
            {
                // No equality check: every set rebuilds HotKeys and raises the change.
                isExpanded = value;
                UpdateHotKeys(value);
                OnPropertyChanged("IsExpanded");
            }
        }

        /// <summary>
        /// Builds F1 to F12, plus S+F1 to S+F12 when expanded, giving 12 or 24 names; a name's
        /// position in HotKeys is what OnSuggestionHotKeySelected turns back into an item index.
        /// </summary>
        private void UpdateHotKeys(bool isExpanded)
        {
            var hotKeys = new System.Collections.Generic.List<string>();
            for (var i = 1; i <= 12; i++)
            {
                hotKeys.Add(string.Format("F{0}", i));
            }

            if (isExpanded)
            {
                for (var i = 1; i <= 12; i++)
                {
                    hotKeys.Add(string.Format("S+F{0}", i));
                }
            }

            HotKeys = hotKeys.ToArray();
        }

        public int SelectedItemIndex
        {
            get { return selectedItemIndex; }
            set
            {
                // Clamps to the bounds of Items: with 5 items, -2 becomes 0 and 7 becomes 4, so
                // MoveUp, PageDown and the scroll methods may step past either end. Items has to
                // be set first, since its Length is read.
                if (value < 0)
                {
                    value = 0;
                }
                else if (value >= Items.Length)
                {
                    value = Items.Length - 1;
                }
                selectedItemIndex = value;
                OnPropertyChanged("SelectedItemIndex");
            }
        }

        [SettingMember]
        public double Opacity
        {
            get { return opacity; }
            set
            {
                if (!Equals(opacity, value))
                {
                    opacity = value;
                    OnPropertyChanged("Opacity");
                }
            }
        }

        /// <summary>
        /// Throws if read before Open or after Close.
        /// </summary>
        public bool IsVisible
        {
            get { return suggestionPopup.IsOpen; }
        }

        public string[] Items
        {
            get { return items; }
            set
            {
                if (!Equals(items, value))
                {
                    items = value;
                    OnPropertyChanged("Items");
                }
            }
        }

        [SettingMember]
        public bool IsAllowMoving
        {
            get { return isAllowMoving; }
            set
            {
                if (!Equals(isAllowMoving, value))
                {
                    isAllowMoving = value;
                    OnPropertyChanged("IsAllowMoving");
                }
            }
        }

        public SuggestionResultMode[] SuggestionResultModes
        {
            get { return suggestionResultModes; }
            private set
            {
                if (!Equals(suggestionResultModes, value))
                {
                    suggestionResultModes = value;
                    OnPropertyChanged("SuggestionResultModes");
                }
            }
        }

        /// <summary>
        /// Must run before Show, Hide, HitTest or any of the index methods, since all of them use
        /// the popup and control made here.
        /// </summary>
        public void Open()
        {
            suggestionControl = new SuggestionWindowContent();
            suggestionControl.DataContext = this;
            suggestionControl.SuggestionItemSelected += OnSuggestionItemSelected;
            suggestionControl.SuggestionHotKeySelected += OnSuggestionHotKeySelected;

            suggestionPopup = new System.Windows.Controls.Primitives.Popup();
            // StaysOpen keeps the popup open when clicks or focus go elsewhere, so only Hide or
            // Close shuts it.
            suggestionPopup.StaysOpen = true;
            suggestionPopup.AllowsTransparency = true;
            // Absolute placement makes HorizontalOffset and VerticalOffset screen coordinates,
            // which PopupLocation, HitTest and the caret placement all rely on.
            suggestionPopup.Placement = System.Windows.Controls.Primitives.PlacementMode.Absolute;
            suggestionPopup.Child = suggestionControl;

            new PopupOpacityBehavior().Attach(suggestionPopup);
        }

        /// <summary>
        /// Detaches the control's handlers and drops both objects; Open has to run again before the
        /// popup is used.
        /// </summary>
        public void Close()
        {
            suggestionControl.SuggestionItemSelected -= OnSuggestionItemSelected;
            suggestionControl.SuggestionHotKeySelected -= OnSuggestionHotKeySelected;
            suggestionControl = null;

            suggestionPopup.IsOpen = false;
            suggestionPopup = null;
        }

        public void Hide()
        {
            suggestionPopup.IsOpen = false;
        }

        /// <summary>
        /// IsAllowMoving chooses a fixed, saved spot over following the caret.
        /// </summary>
        public void Show()
        {
            if (IsAllowMoving)
            {
                ShowAtFixedLocation();
            }
            else
            {
                ShowAtCaretLocation();
            }
        }

        /// <summary>
        /// Tries four placements in order: below the caret with a 20-unit gap, above it, 60 units
        /// to its right, then 60 units to its left. If none fits the work area, the popup keeps its
        /// current offsets.
        /// </summary>
        private void ShowAtCaretLocation()
        {
            EnsureMeasured();

            try
            {
                var rect = GetCaretLocation();
                // Coming back from the fallback spot, the place the popup was left at becomes the
                // saved location before caret placement moves it.
                if (isAtSavedLocation)
                {
                    isAtSavedLocation = false;

                    savedPopupLocation = PopupLocation;
                }

                var workingArea = System.Windows.SystemParameters.WorkArea;
                var p = new Point(suggestionPopup.HorizontalOffset,
                                  suggestionPopup.VerticalOffset);
                var width = suggestionControl.ActualWidth;
                var height = suggestionControl.ActualHeight;
                var popupRight = suggestionPopup.HorizontalOffset + width;

                // Bên Dưới
                if (rect.Bottom + 20 + height <= workingArea.Bottom)
                {
                    // Below or above, the popup moves only when it is hidden, the caret has left
                    // its horizontal span, or the caret's row changed, so it stays put while
                    // typing along one line. Example: work area bottom 800, caret from y 580 to
                    // 600 at x 300, popup 150 high: 600+20+150 = 770 fits, so the popup goes to
                    // 270, 620.
                    if (!IsVisible || rect.X < suggestionPopup.HorizontalOffset ||
                        !IsVisible || rect.X > popupRight || rect.Y != lastCaretRect.Y)
                    {
                        p = rect.BottomLeft;
                        p.X -= 30;
                        if (p.X < workingArea.X)
                        {
                            p.X = workingArea.X;
                        }
                        p.Y += 20;
                    }
                }
                // Bên Trên
                else if (rect.Top - 20 - height >= workingArea.Top)
                {
                    if (!IsVisible || rect.X < suggestionPopup.HorizontalOffset ||
                        !IsVisible || rect.X > popupRight || rect.Y != lastCaretRect.Y)
                    {
                        p = rect.TopLeft;
                        p.X -= 30;
                        if (p.X < workingArea.X)
                        {
                            p.X = workingArea.X;
                        }
                        p.Y = p.Y - 20 - height;
                    }
                }
                // Bên Phải
                else if (rect.Right + 60 + width <= workingArea.Right)
                {
                    // Beside the caret the popup is always moved, and its top is pulled up so its
                    // bottom stays in the work area, though never above the work area's top.
                    p = rect.TopRight;
                    p.X += 60;
                    if (p.Y + height > workingArea.Bottom)
                    {
                        p.Y = workingArea.Bottom - height;
                        if (p.Y < workingArea.Top)
                        {
                            p.Y = workingArea.Top;
                        }
                    }
                }
                // Bên Trái
                else if (rect.Left - 60 - width >= workingArea.Left)
                {
                    p = rect.TopLeft;
                    p.X = p.X - 60 - width;
                    if (p.Y + height > workingArea.Bottom)
                    {
                        p.Y = workingArea.Bottom - height;
                        if (p.Y < workingArea.Top)
                        {
                            p.Y = workingArea.Top;
                        }
                    }
                }

                // Kept so the next call can tell whether the caret moved to another row.
                lastCaretRect = rect;
                PopupLocation = p;
            }
            catch (ApplicationException)
            {
                // Reached when GetCaretLocation finds no caret. The flag moves the popup to the
                // saved spot only on the first failure in a row, so later failures leave it where
                // it is. The popup is opened in both cases.
                if (!isAtSavedLocation)
                {
                    isAtSavedLocation = true;

                    MoveToSavedLocation();
                }
            }

            suggestionPopup.IsOpen = true;
        }

        /// <summary>
        /// ActualWidth stays 0 until the control has been laid out. Measuring with unlimited space
        /// and arranging at the desired size gives real sizes for the first placement.
        /// </summary>
        private void EnsureMeasured()
        {
            if (suggestionControl.ActualWidth == 0)
            {
                suggestionControl.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
                suggestionControl.Arrange(new Rect(new Point(0, 0), suggestionControl.DesiredSize));
            }
        }

        /// <summary>
        /// Screen position of the popup's top-left corner.
        /// </summary>
        private Point PopupLocation
        {
            get { return new Point(suggestionPopup.HorizontalOffset, suggestionPopup.VerticalOffset); }
            set
            {
                suggestionPopup.HorizontalOffset = value.X;
                suggestionPopup.VerticalOffset = value.Y;
            }
        }

        /// <summary>
        /// GetGUIThreadInfo with thread id 0 reads the foreground thread's GUI state; with no caret
        /// window there, an ApplicationException goes to ShowAtCaretLocation. rcCaret is in that
        /// window's client coordinates, so it is shifted by the client origin in screen
        /// coordinates.
        /// </summary>
        private Rect GetCaretLocation()
        {
            var info = new GUITHREADINFO();
            NativeMethods.GetGUIThreadInfo(0, info);
            if (info.hwndCaret == IntPtr.Zero)
            {
                throw new ApplicationException();
            }

            var clientOrigin = new RECT();
            NativeMethods.ClientToScreen(info.hwndCaret, ref clientOrigin);
            var caretRect = info.rcCaret;
            caretRect.OffsetBy(clientOrigin.Left, clientOrigin.Top);

            return new Rect(caretRect.Left, caretRect.Top, caretRect.Width, caretRect.Height);
        }

        private void MoveToSavedLocation()
        {
            EnsureMeasured();

            // With no saved location, the popup goes in the bottom-right corner of the work area,
            // for example at 1200,700 for a 1280x800 area and an 80x100 control; otherwise it goes
            // back to the saved location.
            if (!savedPopupLocation.HasValue)
            {
                var workingArea = System.Windows.SystemParameters.WorkArea;
                // Once computed, this corner is stored and reused by later fallbacks, even if the
                // control's size changes.
                savedPopupLocation = new Point(workingArea.Right - suggestionControl.ActualWidth,
                                               workingArea.Bottom - suggestionControl.ActualHeight);
            }
            PopupLocation = savedPopupLocation.Value;
        }

        private void ShowAtFixedLocation()
        {
            MoveToSavedLocation();
            suggestionPopup.IsOpen = true;
        }

        /// <summary>
        /// Compares screen coordinates with the popup's offsets and the control's size; points
        /// exactly on an edge count as outside.
        /// </summary>
        public bool HitTest(int x, int y)
        {
            return x > suggestionPopup.HorizontalOffset && x < suggestionPopup.HorizontalOffset + suggestionControl.ActualWidth &&
                   y > suggestionPopup.VerticalOffset && y < suggestionPopup.VerticalOffset + suggestionControl.ActualHeight;
        }

        public void SetItems(string[] items)
        {
            this.Items = items;
        }

        public int GetSelectedIndex()
        {
            return SelectedItemIndex;
        }

        public int GetSuggestionIndex(int hotKeyIndex)
        {
            return suggestionControl.OffsetFromSelection(hotKeyIndex);
        }

        public void MoveUp()
        {
            SelectedItemIndex--;
        }

        public void MoveDown()
        {
            SelectedItemIndex++;
        }

        /// <summary>
        /// A page is 24 when expanded and 12 otherwise, matching the hot key count. The view model
        /// index is stepped and clamped here, and the control gets a target counted from its own
        /// selected index.
        /// </summary>
        public void PageUp()
        {
            var index = suggestionControl.GetSelectedIndex();
            SelectedItemIndex -= IsExpanded ? 24 : 12;
            suggestionControl.SetSelectedIndex(index - (IsExpanded ? 24 : 12));
        }

        public void PageDown()
        {
            var index = suggestionControl.GetSelectedIndex();
            SelectedItemIndex += IsExpanded ? 24 : 12;
            suggestionControl.SetSelectedIndex(index + (IsExpanded ? 24 : 12));
        }

        public void ScrollUp()
        {
            // Steps by the system's lines-per-wheel-notch setting; the setter clamps the result.
            SelectedItemIndex -= SystemParameters.WheelScrollLines;
        }

        public void ScrollDown()
        {
            SelectedItemIndex += SystemParameters.WheelScrollLines;
        }

        #region ExpandCollapseCommand

        public ICommand ExpandCollapseCommand
        {
            get { return expandCollapseCommand; }
            private set
            {
                if (!Equals(expandCollapseCommand, value))
                {
                    expandCollapseCommand = value;
                    OnPropertyChanged("ExpandCollapseCommand");
                }
            }
        }

        /// <summary>
        /// The hot key's position in HotKeys is turned into an item index by the control. An index
        /// at or past Items.Length is dropped, so hot keys beyond the last item do nothing.
        /// </summary>
        private void OnSuggestionHotKeySelected(object sender, PopupItemSelectedEventArgs e)
        {
            if (IndexSelected != null)
            {
                var index = suggestionControl.OffsetFromSelection(Array.IndexOf(HotKeys, e.Suggestion));
                if (index < Items.Length)
                {
                    IndexSelected(this, new SuggestionIndexEventArgs(index));
                }
            }
        }

        /// <summary>
        /// Looks the clicked text up in Items; with duplicate texts the first match's index is
        /// raised.
        /// </summary>
        private void OnSuggestionItemSelected(object sender, PopupItemSelectedEventArgs e)
        {
            if (IndexSelected != null)
            {
                var index = Array.IndexOf(Items, e.Suggestion);
                IndexSelected(this, new SuggestionIndexEventArgs(index));
            }
        }

        private void ExpandCollapse()
        {
            // Going through the property also rebuilds HotKeys.
            IsExpanded = !IsExpanded;
        }
        #endregion
    }
}
