/*
 * Code-behind for the basic options content; it only loads its markup.
 */
using System.Windows.Controls;
using System.Windows;

namespace GoTiengViet.WPF.Views
{
    public sealed partial class BasicOptionsView : ContentControl
    {
        public BasicOptionsView()
        {
            InitializeComponent();
        }
    }
}
