using System.Windows;
using Hardcodet.Wpf.TaskbarNotification;
using Microsoft.Practices.Unity;
using GoTiengViet.WPF.ViewModels;
using MineLor;

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for NotifyIconWindow.xaml
    /// </summary>
    public sealed partial class NotifyIconWindow : Window, INotificationService
    {
        public NotifyIconWindow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Forwards to the tray icon so view models can show notices through INotificationService
        /// without a reference to this window.
        /// </summary>
        public void ShowBalloonTip(string title, string tip, BalloonIcon icon) {
            this.taskBarIcon.ShowBalloonTip(title, tip, icon);
        }
    }
}
