namespace InputMethod.Presentation
{
    /// <summary>
    /// Callers pass the editor's view model, which the launcher shows in a modal window.
    /// </summary>
    public interface IMacroEditorLauncher
    {
        void Launch(object viewModel);
    }
}
