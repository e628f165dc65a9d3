/*
 * Turns a Vietnamese-typing flag into the tray icon image: V for true and E for false, both loaded
 * from application resources.
 */
using System;
using System.Windows.Data;

namespace GoTiengViet.WPF.ViewModels
{
    internal sealed class InputModeIconConverter : IValueConverter
    {

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            // The value must be a bool; null or any other type throws on the cast.
            if ((bool)value)
            {
                return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/Icons/V.ico"));
            }
            else
            {
                return new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/Icons/E.ico"));
            }
        }

        public object ConvertBack(object value, Type targetType,
            object parameter, System.Globalization.CultureInfo culture)
        {
            // To avoid this error you just place one way bindings on your control instead of two way bindings
            throw new NotImplementedException();
        }
        #endregion
    }
}
