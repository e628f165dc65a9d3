using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;

namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// A base ViewModel that fires Property Changed events as needed
    /// </summary>
    public abstract class ViewModelBase : INotifyPropertyChanged 
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the ViewModelBase class.
        /// </summary>
        public ViewModelBase() {
        }

        #endregion // Constructor

        #region DisplayName

        /// <summary>
        /// Returns the user-friendly name of this object.
        /// Child classes can set this property to a new value,
        /// or override it to determine the value on-demand.
        /// </summary>
        public virtual string DisplayName { get; protected set; }

        #endregion // DisplayName

        #region Debugging Aides

        /// <summary>
        /// Warns the developer if this object does not have
        /// a public property with the specified name. This 
        /// method does not exist in a Release build.
        /// </summary>
        [Conditional("DEBUG")]
        [DebuggerStepThrough]
        public void VerifyPropertyName(string propertyName) {
            // Verify that the property name matches a real,  
            // public, instance property on this object.
            // An indexer is named "Item", and "Item[]" tells WPF that every index changed.
            if (TypeDescriptor.GetProperties(this)[propertyName] == null && GetType().GetProperty(propertyName.TrimEnd('[', ']')) == null) {
                // Only runs in DEBUG builds; in release a wrong name passes silently and bindings
                // on it never update.
                string msg = "Invalid property name: " + propertyName;
                throw new Exception(msg);
            }
        }

        #endregion // Debugging Aides

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Raised when a property on this object has a new value.
        /// </summary>
        PropertyChangedEventHandler propertyChanged;
        /// <summary>
        /// Implemented explicitly, so subscribers must go through the INotifyPropertyChanged
        /// interface.
        /// </summary>
        event PropertyChangedEventHandler INotifyPropertyChanged.PropertyChanged {
            add { propertyChanged += value; }
            remove { propertyChanged -= value; }
        }

        /// <summary>
        /// Raises this object's PropertyChanged event.
        /// </summary>
        /// <param name="propertyName">The property that has a new value.</param>
        protected void OnPropertyChanged(string propertyName) {
            // Checks the name first so a misspelled property fails loudly while debugging.
            this.VerifyPropertyName(propertyName);

            // Local copy keeps the null check and the call on the same delegate.
            PropertyChangedEventHandler handler = propertyChanged;
            if (handler != null) {
                var e = new PropertyChangedEventArgs(propertyName);
                handler(this, e);
            }
        }

        #endregion // INotifyPropertyChanged Members
    }
}
