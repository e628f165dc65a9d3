/*
 * Binds each tab's visibility to the VisibleTabsViewModel indexer. A context menu of checkable
 * items is bound to the same indexer, so the user can hide or show tabs.
 */
using System.Windows;
using System.Windows.Controls;
using System;
using System.Windows.Input;

namespace GoTiengViet.WPF.Views
{
    public sealed partial class AdvancedOptionsView : UserControl
    {
        public AdvancedOptionsView()
        {
            InitializeComponent();

            var visibilityConverter = (System.Windows.Data.IValueConverter)Application.Current.Resources["BooleanToVisibilityConverter"];

            for (int i = 0; i < tabControlView.Items.Count; i++)
            {
                // The last tab is left out of both the bindings and the menu, so it is always
                // shown and cannot be hidden.
                if(i == tabControlView.Items.Count-1)break;
                var tabItem = (TabItem)this.tabControlView.Items[i];
                // The path "VisibleTabsViewModel[2]" reaches index 2 of the indexer. The converter
                // turns the bool into a Visibility value and back for the two-way binding.
                var binding = new System.Windows.Data.Binding() {
                    Path = new PropertyPath(string.Format("VisibleTabsViewModel[{0}]", i)),
                    Mode = System.Windows.Data.BindingMode.TwoWay,
                    Converter = visibilityConverter,
                };
                tabItem.SetBinding(TabItem.VisibilityProperty, binding);
            }
        }

        private void tabItemTabSelection_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            // Marking the press as handled stops the tab from being selected, so the press only
            // opens the menu.
            e.Handled = true;

            ShowTabsSelectionMenu((UIElement)sender);
        }

        void ShowTabsSelectionMenu(UIElement placementTarget)
        {
            var menu = new ContextMenu();
            menu.Placement = System.Windows.Controls.Primitives.PlacementMode.Right;
            menu.PlacementTarget = placementTarget;
            // The menu is built outside the visual tree, so it needs the DataContext copied in
            // order to resolve its bindings.
            menu.DataContext = this.DataContext;

            for (int i = 0; i < tabControlView.Items.Count; i++)
            {
                if (i == tabControlView.Items.Count - 1) break;
                var tabItem = (TabItem)this.tabControlView.Items[i];
                var binding = new System.Windows.Data.Binding()
                {
                    Path = new PropertyPath(string.Format("VisibleTabsViewModel[{0}]", i)),
                    Mode = System.Windows.Data.BindingMode.TwoWay,
                };
                // Items stay open on click, so several tabs can be toggled in one visit.
                var menuItem = new MenuItem()
                {
                    Header = tabItem.Header,
                    IsCheckable = true,
                    StaysOpenOnClick = true
                };
                menuItem.SetBinding(MenuItem.IsCheckedProperty, binding);
                menu.Items.Add(menuItem);
            }

            menu.IsOpen = true;
        }
    }
}
