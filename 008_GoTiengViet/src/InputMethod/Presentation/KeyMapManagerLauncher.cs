/*
 * Shows a key map manager window modally; the argument must be a Window.
 */
namespace InputMethod.Presentation
{
    using System.Windows;

    public sealed class KeyMapManagerLauncher : IKeyMapManagerLauncher
    {
        public void Launch(object window)
        {
            ((Window)window).ShowDialog();
        }
    }
}
