/*
 * Builds a plain WPF window around MainWindowContent on the first show and reuses it afterwards.
 * Toggling decides between showing and hiding from the window's visibility and minimized state.
 */
#region

using System.Windows;
using System.Windows.Data;
using GoTiengViet.ViewModels;
using GoTiengViet.Views;

#endregion

namespace GoTiengViet.WPF
{
    /// <summary>
    /// Shows the main window, which is created once, hidden rather than closed, and brought back
    /// on the next Show.
    /// </summary>
    public sealed class MainWindowController : InputMethod.Presentation.IMainWindowController
    {
        private Window mainWindow;
        private object dataContext;

        public MainWindowController()
        {
        }

        /// <summary>
        /// Copied into the window only when it is built, so it has to be set before the first
        /// ShowMainWindow.
        /// </summary>
        public object DataContext
        {
            get { return dataContext; }
            set { dataContext = value; }
        }

        public void ShowMainWindow()
        {
            if (mainWindow == null)
            {
                var mainWindowContent = new GoTiengViet.WPF.Views.MainWindowContent();
                // The binding has no source, so it resolves against the window's DataContext,
                // which the content inherits.
                mainWindowContent.SetBinding(GoTiengViet.WPF.Views.MainWindowContent.IsAdvancedOptionsVisibleProperty, new Binding("IsAdvancedOptionsVisible") { Mode = BindingMode.OneWay });

                mainWindow = new Window();

                mainWindow.Width = 600;
                mainWindow.SizeToContent = SizeToContent.Height;
                mainWindow.Title = "GoTiengVietFx";
                mainWindow.Content = mainWindowContent;
                mainWindow.DataContext = DataContext;
                mainWindow.Closing += OnClosing;
            }

            // Restores a minimized window and brings it to the front, on first and later shows
            // alike.
            mainWindow.WindowState = WindowState.Normal;
            mainWindow.Show();
            mainWindow.Activate();
        }

        private void OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Cancelling keeps the window object alive, so ShowMainWindow shows the same instance
            // again.
            e.Cancel = true;
            mainWindow.Hide();
        }

        public void HideMainWindow()
        {
            if (mainWindow != null)
            {
                mainWindow.Hide();
            }
        }

        public void ToggleMainWindow()
        {
            if (IsShown())
            {
                HideMainWindow();
            }
            else
            {
                ShowMainWindow();
            }
        }

        /// <summary>
        /// Null until the first ShowMainWindow.
        /// </summary>
        public object Window
        {
            get { return mainWindow; }
        }

        private void OnDeinitialized(object sender, System.EventArgs e)
        {
            mainWindow = null;
        }

        private bool IsShown()
        {
            // A minimized or hidden window counts as not shown, so toggling a minimized window
            // restores it rather than hiding it.
            return mainWindow != null && mainWindow.WindowState != WindowState.Minimized && mainWindow.IsVisible;
        }
    }
}
