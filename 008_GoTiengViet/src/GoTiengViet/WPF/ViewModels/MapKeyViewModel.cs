using A;

namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// One key of a key map being edited: the key and what it does.
    /// </summary>
    public sealed class MapKeyViewModel : ViewModelBase
    {
        private char _Char;
        private KeyFunctionValue _Function;

        public MapKeyViewModel(char c, KeyFunctionValue function)
        {
            _Char = c;
            _Function = function;
        }

        public char Char
        {
            get { return _Char; }
            set
            {
                _Char = value;
                OnPropertyChanged("Char");
            }
        }

        public KeyFunctionValue Function
        {
            get { return _Function; }
            set
            {
                _Function = value;
                OnPropertyChanged("Function");
            }
        }
    }
}
