/*
 * Shows the basic options view as a modal, unmovable, size-to-content window centered on its
 * owner, and blurs the owner while the dialog is open.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Effects;
using GoTiengViet.WPF.ViewModels;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
    public sealed class OptionsWindowService : IOptionsWindowService {

        /// <summary>
        /// The argument must be the owner Window; anything else throws an invalid cast.
        /// </summary>
        public void Show(object ownerWindow) 
        {
            var owner = (Window)ownerWindow;

            var window = new GoTiengViet.WPF.Views.CustomWindow()
            {
                SizeToContent = SizeToContent.WidthAndHeight,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                ShowInTaskbar = false,
                IsMoveable = false,
                Content = new GoTiengViet.WPF.Views.BasicOptionsView(),
                Owner = owner
            };
            // Any mouse press anywhere on the window closes it.
            window.MouseDown += new MouseButtonEventHandler((sender,e) => ((Window)sender).Close());


            // The blur is removed only after ShowDialog returns, so the owner stays blurred for
            // the whole modal session.
            owner.Effect = new BlurEffect();
            window.ShowDialog();
            owner.Effect = null;
        }
    }
}
