/*
 * Gets and sets the macro replace rules that MainViewModel gives the input processor.
 */
namespace InputMethod.Presentation
{
    public interface IMacroStore
    {
        A.ReplaceRule[] GetMacros();

        void SetMacros(A.ReplaceRule[] macros);
    }
}
