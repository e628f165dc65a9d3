/*
 * Shows, hides or toggles the main window; Window serves as owner for the about window.
 */
namespace InputMethod.Presentation
{
    public interface IMainWindowController
    {
        void ShowMainWindow();

        void HideMainWindow();

        void ToggleMainWindow();

        object Window { get; }
    }
}
