/*
 * A user control for picking the key part of a hot key by pressing that key in a text box. Each
 * key press is caught before the text box sees it, turned into a virtual-key code, shown as text,
 * and written into the bound HotKeyItem through its SetKey method. Pressing a modifier alone, or
 * using the clear button, stores VK.NONE. When a different HotKeyItem is bound, the property
 * callback shows that item's key. The control also raises TextBoxGotFocus when its text box gets
 * focus.
 */
#region

using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GoTiengViet.Win32;
using MineLor;
using MineLor.Interop.Enums;

#endregion

namespace GoTiengViet.WPF
{
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public sealed partial class HotKeySelector : UserControl
    {
        public HotKeySelector()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Defaults to null; until a HotKeyItem is bound, key presses still change the text, but
        /// SetHotKey stores nothing.
        /// </summary>
        public static readonly DependencyProperty HotKeyProperty = DependencyProperty.Register("HotKey", typeof(HotKeyItem), typeof(HotKeySelector), new UIPropertyMetadata(null, new PropertyChangedCallback(HotKeyPropertyChanged)));

        public HotKeyItem HotKey
        {
            get { return (HotKeyItem)GetValue(HotKeyProperty); }
            set { SetValue(HotKeyProperty, value); }
        }

        public event EventHandler TextBoxGotFocus;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private void TextBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            Key key = e.Key;
            // While Alt is held, WPF reports Key.System and puts the real key in SystemKey, so the
            // real key is read from there.
            if(key == Key.System)
            {
                key = e.SystemKey;
            }

            VK vk = (VK)KeyInterop.VirtualKeyFromKey(key);
            // A modifier alone cannot be the hotkey, so the box is cleared and VK.NONE is stored.
            if(KeyConstants.ModifierKeys.Has(vk))
            {
                vk = VK.NONE;
                textBox.Text = null;
            }
            else
            {
                string name = key.ToString();
                // Punctuation keys have enum names such as OemComma, so for those keys the
                // character from VKExtensions.ToChar is shown instead of the name.
                if(name.StartsWith("oem", StringComparison.CurrentCultureIgnoreCase))
                {
                    char ch = VKExtensions.ToChar(vk);
                    textBox.Text = ch.ToString();
                }
                else
                {
                    textBox.Text = name;
                }
            }

            SetHotKey(vk);
            // Marking the event handled stops the text box from inserting the typed character
            // itself, so the text set above is kept.
            e.Handled = true;
        }

        private void SetHotKey(VK vk)
        {
            HotKeyItem hotKey = this.HotKey;
            // With no HotKeyItem bound, the chosen key is shown but not stored.
            if(hotKey != null)
            {
                hotKey.SetKey(vk);
            }
        }

        /// <summary>
        /// Shows the key of the hot key now bound, or nothing for a hot key of modifiers alone.
        /// </summary>
        private static void HotKeyPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var selector = (HotKeySelector)d;
            var hotKey = (HotKeyItem)e.NewValue;
            // Shows the VK enum name, which for punctuation keys can differ from the character
            // shown after a key press.
            selector.textBox.Text = hotKey == null || hotKey.HotKey.Key == VK.NONE ? null : hotKey.HotKey.Key.ToString();
        }

        private void textBox_GotFocus(object sender, RoutedEventArgs e)
        {
            // Raised only when a handler is attached; the sender is this control, not the inner
            // text box.
            if(TextBoxGotFocus != null)
            {
                TextBoxGotFocus.Invoke(this, EventArgs.Empty);
            }
        }

        private void ClearButton_Click(object sender, RoutedEventArgs e)
        {
            // Clearing stores VK.NONE, the same result as pressing a modifier alone.
            textBox.Text = null;
            SetHotKey(VK.NONE);
        }
    }
}
