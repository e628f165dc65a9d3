using System;
using System.Reflection;
using System.Runtime.Remoting.Services;
using System.Windows.Data;
using Microsoft.Expression.Interactivity.Core;
using GoTiengViet.Core;
using GoTiengViet.Platform;
using GoTiengViet.WPF.Services;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class VersionViewModel : ViewModelBase
    {
        public VersionViewModel()
        {
            // GetEntryAssembly is null when called from unmanaged code, leaving VersionName null.
            var asm = Assembly.GetEntryAssembly();
            if (asm != null)
            {
                VersionName = asm.GetName().Version.ToString();

            }
        }

        string m_VersionName;
        public string VersionName
        {
            get { return m_VersionName; }
            private set {
                m_VersionName = value;
                OnPropertyChanged("VersionName");
            }
        }
    }

    /// <summary>
    /// Maps a bool to one of two tray icons; the value must be a bool or the cast throws.
    /// </summary>
    internal sealed class IOIconConverter : IValueConverter
    {

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            if ((bool)value)
            {
                return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/Icons/V.ico"));
            }
            else
            {
                return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/Icons/E.ico"));
            }
        }

        /// <summary>
        /// One-way only; a two-way binding that writes back throws here.
        /// </summary>
        public object ConvertBack(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            // To avoid this error you just place one way bindings on your control instead of two way bindings
            throw new NotImplementedException();
        }
        #endregion
    }
}
