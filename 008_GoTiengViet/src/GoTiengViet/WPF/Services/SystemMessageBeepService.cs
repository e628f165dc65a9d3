/*
 * Maps the view model's beep choice to one of two standard system sounds.
 */
using System;

namespace GoTiengViet.WPF.Services
{
    /// <summary>
    /// Implementation of <see cref="IMessageBeepService"/> that plays the standard system sounds.
    /// </summary>
    public sealed class SystemMessageBeepService : IMessageBeepService
    {
        public void Play(GoTiengViet.WPF.ViewModels.BeepSound beepSound)
        {
            switch (beepSound)
            {
                case GoTiengViet.WPF.ViewModels.BeepSound.Exclamation:
                    System.Media.SystemSounds.Exclamation.Play();
                    break;
                case GoTiengViet.WPF.ViewModels.BeepSound.Beep:
                    System.Media.SystemSounds.Beep.Play();
                    break;
                // Any other value, including a number cast to the enum that names no member,
                // throws instead of playing nothing.
                default:
                    throw new ArgumentOutOfRangeException("beepSound");
            }
        }
    }
}
