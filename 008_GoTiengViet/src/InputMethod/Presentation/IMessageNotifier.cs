/*
 * Shows a balloon with a title, a message and a BalloonIcon, as App.Activate does.
 */
namespace InputMethod.Presentation
{
    public interface IMessageNotifier
    {
        void ShowBalloon(string title, string message, BalloonIcon icon);
    }
}
