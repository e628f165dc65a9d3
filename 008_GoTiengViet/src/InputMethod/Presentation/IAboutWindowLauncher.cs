/*
 * Opens the about window; MainViewModel passes the main window as owner.
 */
namespace InputMethod.Presentation
{
    public interface IAboutWindowLauncher
    {
        void Launch(object owner);
    }
}
