namespace InputMethod.Presentation
{
    /// <summary>
    /// Callers pass the KeyMapManagementWindow to show.
    /// </summary>
    public interface IKeyMapManagerLauncher
    {
        void Launch(object window);
    }
}
