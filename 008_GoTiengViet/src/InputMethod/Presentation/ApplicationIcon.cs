/*
 * Loads the program icon from a pack URI into an ImageSource and hands it out through IIconSource.
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;

    /// <summary>
    /// The program's icon, shown on its windows.
    /// </summary>
    public sealed class ApplicationIcon : IIconSource
    {
        /// <summary>
        /// Private, so instances come only from Load.
        /// </summary>
        private ApplicationIcon(ImageSource icon)
        {
            Icon = icon;
        }

        public ImageSource Icon { get; private set; }

        public static ApplicationIcon Load()
        {
            return new ApplicationIcon(new BitmapImage(new Uri("pack://application:,,,/Icons/V.ico")));
        }
    }
}
