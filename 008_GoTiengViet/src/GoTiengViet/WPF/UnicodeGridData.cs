/*
 * Bindable pair of a character and its key function, for use as a grid row. Each setter raises
 * PropertyChanged only when the value really differs, so repeated identical writes do not refresh
 * bindings.
 */
using System;
using System.ComponentModel;
using A;

namespace GoTiengViet.WPF
{

    public sealed class UnicodeGridData : INotifyPropertyChanged{

        public UnicodeGridData() { }

        /// <summary>
        /// The values go through the property setters, but no handler can be attached yet during
        /// construction.
        /// </summary>
        public UnicodeGridData(char c, KeyFunctionValue f) {
            Char = c;
            Function = f;
        }

        private char m_Char;
        public char Char {
            get { return m_Char; }
            set {
                if (Object.Equals(m_Char, value) == false) {
                    m_Char = value;
                    OnPropertyChanged("Char");
                }
            }
        }

        private KeyFunctionValue m_Function;
        public KeyFunctionValue Function {
            get { return m_Function; }
            set {
                if (Object.Equals(m_Function, value) == false) {
                    m_Function = value;
                    OnPropertyChanged("Function");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Public so callers can force a refresh. The handler is copied first, so an unsubscribe
        /// between the check and the call cannot null it.
        /// </summary>
        public void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));

            }
        }
    }


}
