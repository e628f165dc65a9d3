/*
 * Icon kinds that IMessageNotifier.ShowBalloon takes; App.Activate uses Info.
 */
namespace InputMethod.Presentation
{
    public enum BalloonIcon
    {
        None,
        Info,
        Warning,
        Error,
    }
}
