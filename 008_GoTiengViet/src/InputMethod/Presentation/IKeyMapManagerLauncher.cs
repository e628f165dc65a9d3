namespace InputMethod.Presentation
{
    /// <summary>
    /// Callers pass the KeyMapManagerWindow to show.
    /// </summary>
    public interface IKeyMapManagerLauncher
    {
        void Launch(object window);
    }
}
