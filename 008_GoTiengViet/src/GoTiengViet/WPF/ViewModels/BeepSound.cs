namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// Sounds played by IMessageBeepService; adding a value needs a matching case there or Play
    /// throws.
    /// </summary>
    public enum BeepSound
    {
        Exclamation,
        Beep
    }
}
