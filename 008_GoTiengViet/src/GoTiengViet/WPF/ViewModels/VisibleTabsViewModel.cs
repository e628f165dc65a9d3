/*
 * Tracks which options tabs are shown, as a list of tab indices, and which tab is selected. Views
 * read and change this state through the bool indexer. Both the list and the selection are setting
 * members, so they persist through the options storage.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.ObjectModel;
using MineLor;
using GoTiengViet.WPF.Services;
namespace GoTiengViet.WPF.ViewModels
{
    public sealed class VisibleTabsViewModel : ViewModelBase
    {
        ObservableCollection<int> m_VisibleTabs;
        int m_SelectedIndex;

        public VisibleTabsViewModel()
        {
            var tabs = new ObservableCollection<int>();
            // Tab 0 starts visible, and SelectedIndex starts at 0 from its field default, so the
            // selection matches.
            tabs.Add(0);
            VisibleTabs = tabs;
        }

        [SettingMember]
        public ObservableCollection<int> VisibleTabs
        {
            get { return m_VisibleTabs; }
            private set
            {
                if (Object.Equals(m_VisibleTabs, value) == false)
                {
                    m_VisibleTabs = value;
                    OnPropertyChanged("VisibleTabs");
                    // Replacing the list also notifies indexer bindings, because every index
                    // lookup may now give a different result.
                    OnPropertyChanged("Item");
                }
            }
        }

        /// <summary>
        /// Setting true adds the index and selects it when nothing is selected. Setting false
        /// removes the index and, if it was selected, moves the selection to the first remaining
        /// tab, or to -1 when none is left. For example, with tabs [0, 2] and 2 selected, hiding 2
        /// selects 0.
        /// </summary>
        public bool this[int index]
        {
            get { return VisibleTabs.Contains(index); }
            set
            {
                if (value)
                {
                    if (VisibleTabs.Contains(index) == false)
                    {
                        VisibleTabs.Add(index);
                        if (SelectedIndex == -1)
                        {
                            SelectedIndex = index;
                        }
                    }
                }
                else if (VisibleTabs.Contains(index))
                {
                    VisibleTabs.Remove(index);
                    if (index == SelectedIndex)
                    {
                        if (VisibleTabs.Count > 0)
                        {
                            SelectedIndex = VisibleTabs[0];
                        }
                        else
                        {
                            SelectedIndex = -1;
                        }
                    }
                }
                OnPropertyChanged("Item[]");
            }
        }

        [SettingMember]
        public int SelectedIndex
        {
            get { return m_SelectedIndex; }
            set
            {
                if (Object.Equals(m_SelectedIndex, value) == false)
                {
                    m_SelectedIndex = value;
                    OnPropertyChanged("SelectedIndex");
                }
            }
        }
    }
}
