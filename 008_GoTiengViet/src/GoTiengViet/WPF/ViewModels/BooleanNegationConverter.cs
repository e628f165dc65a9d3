using System;
using System.Globalization;
using System.Windows.Data;

namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// Binds a bool the other way round, in both directions.
    /// </summary>
    public sealed class BooleanNegationConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(bool)value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(bool)value;
        }
    }
}
