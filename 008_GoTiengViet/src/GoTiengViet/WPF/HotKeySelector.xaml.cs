#region

using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GoTiengViet.Utils;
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

        public static readonly DependencyProperty HotKeyProperty = DependencyProperty.Register("HotKey", typeof(IHotKey), typeof(HotKeySelector), new UIPropertyMetadata(null, new PropertyChangedCallback(HotKeyPropertyChanged)));

        public IHotKey HotKey
        {
            get { return (IHotKey)GetValue(HotKeyProperty); }
            set { SetValue(HotKeyProperty, value); }
        }

        public event EventHandler TextBoxGotFocus;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private void TextBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            Key key = e.Key;
            // With Alt held, WPF reports Key.System and puts the real key in SystemKey.
            if(key == Key.System)
            {
                key = e.SystemKey;
            }

            VK vk = (VK)KeyInterop.VirtualKeyFromKey(key);
            // A modifier alone cannot be the hotkey, so the box is cleared and VK.None is stored.
            if(ArrayUtil.Contains<VK>(KeyConstants.ModifierKeys, vk))
            {
                vk = VK.None;
                textBox.Text = null;
            }
            else
            {
                string name = key.ToString();
                // Punctuation keys have Oem-prefixed names, so the box shows the character the key
                // produces instead.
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
            // Marked handled so the key is not typed into the box as text.
            e.Handled = true;
        }

        private void SetHotKey(VK vk)
        {
            // With no HotKey bound, the box text still changes but nothing is stored.
            IHotKey hotKey = this.HotKey;
            if(hotKey != null)
            {
                hotKey.SetKey(vk);
            }
        }

        private void textBox_GotFocus(object sender, RoutedEventArgs e)
        {
            if(TextBoxGotFocus != null)
            {
                TextBoxGotFocus.Invoke(this, EventArgs.Empty);
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // Clearing stores VK.None, the same result as pressing a modifier alone.
            textBox.Text = null;
            SetHotKey(VK.None);
        }
    }
}
