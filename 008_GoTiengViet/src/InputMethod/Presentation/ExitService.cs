/*
 * Ends the WPF program by shutting down the current Application.
 */
namespace InputMethod.Presentation
{
    using System.Windows;

    public sealed class ExitService : IExitService
    {
        public void Exit()
        {
            Application.Current.Shutdown();
        }
    }
}
