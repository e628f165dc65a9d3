/*
 * Contract for ending the program, which ExitService implements through WPF shutdown.
 */
namespace InputMethod.Presentation
{
    public interface IExitService
    {
        void Exit();
    }
}
