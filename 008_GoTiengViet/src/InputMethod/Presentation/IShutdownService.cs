/*
 * Contract for the work done at shutdown; ShutdownService stops the input hooks.
 */
namespace InputMethod.Presentation
{
    public interface IShutdownService
    {
        void Shutdown();
    }
}
