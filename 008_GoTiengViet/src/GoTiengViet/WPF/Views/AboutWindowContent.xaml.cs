/*
 * Code-behind for the about panel: when a hyperlink in it is clicked, the link's absolute address
 * is passed to Process.Start, so the system's default handler opens it.
 */
#region

using System.Diagnostics;
using System.Windows.Controls;
using System.Windows.Navigation;

#endregion

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for AboutWindowContent.xaml
    /// </summary>
    public sealed partial class AboutWindowContent : UserControl
    {
        public AboutWindowContent()
        {
            InitializeComponent();
        }

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            Process.Start(e.Uri.AbsoluteUri);
        }
    }
}
