namespace InputMethod.Presentation
{
    /// <summary>
    /// SetMacros receives only the macros that passed validation.
    /// </summary>
    public interface IMacroStore
    {
        Macro[] GetMacros();

        void SetMacros(Macro[] macros);
    }
}
