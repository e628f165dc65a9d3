namespace InputMethod.Presentation
{
    /// <summary>
    /// Callers pass the dialog window itself as the argument.
    /// </summary>
    public interface IMacroEditorLauncher
    {
        void Launch(object owner);
    }
}
