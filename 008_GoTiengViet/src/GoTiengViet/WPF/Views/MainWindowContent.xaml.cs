/*
 * Switches the main content between simple and advanced layouts through a bool dependency
 * property. Its change callback resizes the text, relabels the toggle button and plays a
 * storyboard from the control's resources.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace GoTiengViet.WPF.Views
{
    public sealed partial class MainWindowContent : UserControl
    {
        public MainWindowContent()
        {
            InitializeComponent();
        }

        public static readonly DependencyProperty IsAdvancedOptionsVisibleProperty =
            DependencyProperty.Register("IsAdvancedOptionsVisible", typeof(bool), typeof(MainWindowContent),
                new UIPropertyMetadata(false, new PropertyChangedCallback(IsAdvancedOptionsVisiblePropertyChanged)));

        public bool IsAdvancedOptionsVisible
        {
            get { return (bool)GetValue(IsAdvancedOptionsVisibleProperty); }
            set { SetValue(IsAdvancedOptionsVisibleProperty, value); }
        }

        /// <summary>
        /// True sets font size 12 and plays SimpleToAdvanced; false sets font size 20 and plays
        /// AdvancedToSimple. The callback runs only on a real change, so the default false does not
        /// play the reverse animation at load.
        /// </summary>
        public static void IsAdvancedOptionsVisiblePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var content = (MainWindowContent)d;
            if ((bool)e.NewValue)
            {
                content.FontSize = 12d;
                content.advancedOptionsButton.Content = "Hiện ít lựa chọn";
                var storyboard = (Storyboard)content.Resources["SimpleToAdvanced"];
                storyboard.Begin(content);
                return;
            }
            content.FontSize = 20d;
            content.advancedOptionsButton.Content = "Hiện nhiều lựa chọn";
            var reverseStoryboard = (Storyboard)content.Resources["AdvancedToSimple"];
            reverseStoryboard.Begin(content);
        }
    }
}
