using System.Windows;
using System.Globalization;
using System.Windows.Media;
using H.NotifyIcon;
using H.NotifyIcon.Core;
using InputMethod.Presentation;
using VietnameseInput;
using GoTiengViet.WPF.ViewModels;
using MineLor;

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for NotifyIconWindow.xaml
    /// </summary>
    public sealed partial class NotifyIconWindow : Window, IMessageNotifier, IInputModeSetter
    {
        public NotifyIconWindow()
        {
            InitializeComponent();
            // The window itself is never shown, so the tray icon is created here.
            this.taskBarIcon.ForceCreate(false);
        }

        /// <summary>
        /// Forwards to the tray icon so view models can show notices through IMessageNotifier
        /// without a reference to this window.
        /// </summary>
        public void ShowBalloon(string title, string tip, BalloonIcon icon) {
            this.taskBarIcon.ShowNotification(title, tip, (NotificationIcon)icon);
        }

        /// <summary>
        /// Shows the V or E icon at once; the icon's binding keeps following typing on and off.
        /// </summary>
        public void SetInputMode(InputMode mode) {
            var icon = new InputModeIconConverter().Convert(mode == InputMode.Vietnamese, typeof(ImageSource), null, CultureInfo.CurrentCulture);
            this.taskBarIcon.SetCurrentValue(TaskbarIcon.IconSourceProperty, icon);
        }
    }
}
