/*
 * Plain data holder for a named key map: a Name and an observable list of MapKeyViewModel entries,
 * which starts empty. Neither property raises change notifications, so a binding sees a replaced
 * value only when it reads again.
 */
#region

using System.Collections.ObjectModel;
using System.Windows;

#endregion

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class MapDefinitionViewModel
    {
        private string _Name;

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        private ObservableCollection<MapKeyViewModel> _Keys;

        public ObservableCollection<MapKeyViewModel> Keys
        {
            get { return _Keys; }
            set { _Keys = value; }
        }

        public MapDefinitionViewModel()
        {
            Keys = new ObservableCollection<MapKeyViewModel>();
        }
    }
}
