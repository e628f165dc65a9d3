#region

using System.Windows;
using System.Windows.Data;
using GoTiengViet.ViewModels;
using GoTiengViet.Views;

#endregion

namespace GoTiengViet.WPF
{
    /// <summary>
    /// Shows the advanced options in a window that is created once, hidden rather than closed, and
    /// brought back on the next Show.
    /// </summary>
    public sealed class PopupWindow : InputMethod.Presentation.IMainWindowController
    {
        private Window suggestionWindow;
        private object dataContext;

        public PopupWindow()
        {
        }

        public object DataContext
        {
            get { return dataContext; }
            set { dataContext = value; }
        }

        public void ShowMainWindow()
        {
            if (suggestionWindow == null)
            {
                var advanceOptionsView = new GoTiengViet.WPF.Views.MainWindowContent();
                // The binding has no source of its own and resolves against the window's
                // DataContext set below.
                advanceOptionsView.SetBinding(GoTiengViet.WPF.Views.MainWindowContent.IsAdvancedOptionsVisibleProperty, new Binding("IsAdvancedOptionsVisible") { Mode = BindingMode.OneWay });

                suggestionWindow = new Window();

                suggestionWindow.Width = 600;
                suggestionWindow.SizeToContent = SizeToContent.Height;
                suggestionWindow.Title = "GoTiengVietFx";
                suggestionWindow.Content = advanceOptionsView;
                // DataContext is only read when the window is first created; setting it later does
                // not reach the window.
                suggestionWindow.DataContext = DataContext;
                suggestionWindow.Closing += OnClosing;
            }

            suggestionWindow.WindowState = WindowState.Normal;
            suggestionWindow.Show();
            suggestionWindow.Activate();
        }

        private void OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Closing is cancelled so the window and its bindings live on for the next Show.
            e.Cancel = true;
            suggestionWindow.Hide();
        }

        public void HideMainWindow()
        {
            if (suggestionWindow != null)
            {
                suggestionWindow.Hide();
            }
        }

        public void ToggleMainWindow()
        {
            if (IsBusy())
            {
                HideMainWindow();
            }
            else
            {
                ShowMainWindow();
            }
        }

        public object Window
        {
            get { return suggestionWindow; }
        }

        private void OnDeinitialized(object sender, System.EventArgs e)
        {
            suggestionWindow = null;
        }

        /// <summary>
        /// A minimized or hidden window counts as not shown, so Toggle brings it back instead of
        /// hiding it.
        /// </summary>
        private bool IsBusy()
        {
            return suggestionWindow != null && suggestionWindow.WindowState != WindowState.Minimized && suggestionWindow.IsVisible;
        }
    }
}
