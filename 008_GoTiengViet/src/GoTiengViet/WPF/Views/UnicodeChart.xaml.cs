using System.Windows;

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Lists UnicodeGridData rows: each character with the key function that types it.
    /// </summary>
    public sealed partial class UnicodeChart : Window
    {
        public UnicodeChart()
        {
            InitializeComponent();
        }
    }
}
