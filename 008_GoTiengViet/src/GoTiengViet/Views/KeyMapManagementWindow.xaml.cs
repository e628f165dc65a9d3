/*
 * Code-behind for the key map window: it answers the close command, clears a text box on each key
 * press and scrolls a data grid to its new selection.
 */
#region

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

#endregion

namespace GoTiengViet.Views
{
    public sealed partial class KeyMapManagementWindow : Window
    {
        public KeyMapManagementWindow()
        {
            InitializeComponent();
        }

        private void CloseCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void CloseCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            Close();
        }

        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // WPF raises KeyDown before the typed text is inserted, so clearing here leaves only
            // the newly typed character in the box.
            var textBox = (TextBox)sender;
            textBox.Clear();
        }

        private void DataGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var keyDataGrid = (DataGrid)sender;
            if (keyDataGrid.SelectedItem != null)
            {
                // Deferred to ContextIdle so the grid finishes layout for the new selection first;
                // any selection change, not only a click, is brought into view.
                Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, (Action)(() => keyDataGrid.ScrollIntoView(keyDataGrid.SelectedItem)));
            }
        }
    }
}
