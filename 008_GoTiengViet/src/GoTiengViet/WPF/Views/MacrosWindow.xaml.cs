/*
 * Window for editing macros. Its Close command handlers always allow the command, and when it runs
 * they close this window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for MacrosWindow.xaml
    /// </summary>
    public sealed partial class MacrosWindow : Window
    {
        public MacrosWindow()
        {
            InitializeComponent();
        }

        private void CloseCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Always true, so closing is never blocked by the window's state.
            e.CanExecute = true;
        }

        private void CloseCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            this.Close();
        }
    }
}
