/*
 * The list part of the suggestion popup. When the list gets a new, non-empty items source, the
 * first item is selected once pending work at higher dispatcher priority is done, and each newly
 * selected item is scrolled into view. Clicks on an item label or a hot-key label are passed out
 * through SuggestionItemSelected or SuggestionHotKeySelected, carrying the label text. Callers
 * move the selection with OffsetFromSelection, GetSelectedIndex and SetSelectedIndex, which work
 * on raw indexes and check no range.
 */
#region

using System;
using GoTiengViet.ViewModels;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;
using GoTiengViet.Utils;

#endregion

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for SuggestionWindowContent.xaml
    /// </summary>
    public sealed partial class SuggestionWindowContent : UserControl
    {
        public SuggestionWindowContent()
        {
            InitializeComponent();
        }

        public event EventHandler<PopupItemSelectedEventArgs> SuggestionItemSelected;
        public event EventHandler<PopupItemSelectedEventArgs> SuggestionHotKeySelected;

        private void listBox_TargetUpdated(object sender, DataTransferEventArgs e)
        {
            // TargetUpdated fires for every binding on the list that has NotifyOnTargetUpdated
            // set, so only ItemsSource changes are acted on.
            if(e.Property == ItemsControl.ItemsSourceProperty && listBox.Items.Count > 0)
            {
                // Queued at ContextIdle so the selection is made after pending layout and
                // rendering for the new items, not while the source is still being applied.
                Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(SelectFirstItem));
            }
        }

        private void Label_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if(SuggestionItemSelected != null)
            {
                // The label content is cast to String, so a label holding any other type would
                // throw here.
                String item = (String)((Label)sender).Content;
                SuggestionItemSelected.Invoke(this, new PopupItemSelectedEventArgs(item));
            }
        }

        private void LabelHotKey_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if(SuggestionHotKeySelected != null)
            {
                String item = (String)((Label)sender).Content;
                SuggestionHotKeySelected.Invoke(this, new PopupItemSelectedEventArgs(item));
            }
        }

        private void listBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if(e.AddedItems.Count > 0)
            {
                // Only the first added item is scrolled into view; with single selection that is
                // the new selected item.
                listBox.ScrollIntoView(e.AddedItems[0]);
            }
        }

        private void SelectFirstItem()
        {
            listBox.SelectedIndex = 0;
        }

        public int OffsetFromSelection(int step)
        {
            // Only adds step to the current index: with index 2 and step -3 it gives -1, and with
            // nothing selected (-1) a step of 1 gives 0. The caller must keep the result in range.
            return listBox.SelectedIndex + step;
        }

        public int GetSelectedIndex()
        {
            return listBox.SelectedIndex;
        }

        public void SetSelectedIndex(int index)
        {
            // Setting -1 clears the selection; a valid index also scrolls that item into view
            // through listBox_SelectionChanged.
            listBox.SelectedIndex = index;
        }
    }
}
