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

    /// <summary>
    /// Writes an option value that is not plain text, and reads it back into the same object.
    /// </summary>
    public interface IValueSerializer
    {
        bool Handles(object model);

        string ToStringValue(object model);

        void FromStringToModel(object model, string value);
    }
}

namespace GoTiengViet.WPF.Services
{
    public interface IMessageBeepService
    {
        void Play(GoTiengViet.WPF.ViewModels.BeepSound beepSound);
    }
}

namespace GoTiengViet.WPF
{
    public interface IUnicodeChartService
    {
        void Open(object o);
    }
}

namespace MineLor.ViewModelSupports
{
    using System;
    using System.Windows.Input;

    /// <summary>
    /// A command that runs an action when its condition allows; WPF asks the condition again
    /// whenever the input state changes.
    /// </summary>
    public sealed class ActionCommand : ICommand
    {
        private readonly Action _execute;
        private readonly Func<bool> _canExecute;

        public ActionCommand(Action execute, Func<bool> canExecute)
        {
            _execute = execute;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return _canExecute();
        }

        public void Execute(object parameter)
        {
            _execute();
        }
    }
}

namespace MineLor.Wpf.Behaviors.Core
{
    using System.Windows;
    using System.Windows.Controls.Primitives;
    using System.Windows.Data;

    /// <summary>
    /// Makes a popup fully opaque while the pointer is over it, and gives its content back its
    /// bound opacity when the pointer leaves.
    /// </summary>
    public sealed class PopupOpacityBehavior
    {
        public void Attach(Popup popup)
        {
            popup.MouseEnter += (sender, e) => popup.Child.SetCurrentValue(UIElement.OpacityProperty, 1d);
            popup.MouseLeave += (sender, e) =>
            {
                var binding = BindingOperations.GetBindingExpression(popup.Child, UIElement.OpacityProperty);
                if (binding != null)
                {
                    binding.UpdateTarget();
                }
            };
        }
    }
}

namespace MineLor.Interop.Enums
{
    public static class KeyConstants
    {
        /// <summary>
        /// The keys that only modify another key.
        /// </summary>
        public static readonly VK[] ModifierKeys =
        {
            VK.SHIFT, VK.CONTROL, VK.MENU, VK.LSHIFT, VK.RSHIFT, VK.LCONTROL, VK.RCONTROL, VK.LMENU, VK.RMENU, VK.LWIN, VK.RWIN
        };
    }

    public static class VKExtensions
    {
        /// <summary>
        /// The character the key types without modifiers, or '\0' for none.
        /// </summary>
        public static char ToChar(VK key)
        {
            return (char)(MineLor.Win32.NativeMethods.MapVirtualKey((uint)key, 2) & 0xFFFF);
        }
    }
}
