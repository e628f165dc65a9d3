/*
 * Window for the code map converter; its code-behind only loads the window's markup.
 */
#region

using System.Windows;

#endregion

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for CodeMapConverterWindow.xaml
    /// </summary>
    public sealed partial class CodeMapConverterWindow : Window
    {
        public CodeMapConverterWindow()
        {
            InitializeComponent();
        }
    }
}
