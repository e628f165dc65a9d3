/*
 * A switch that turns foreground-process watching on or off, which ProcessWatcher implements.
 */
namespace InputMethod.Presentation
{
    public interface IProcessWatcher
    {
        bool IsEnabled { get; set; }
    }
}
