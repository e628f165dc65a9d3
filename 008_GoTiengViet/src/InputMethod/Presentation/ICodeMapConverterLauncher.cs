/*
 * Opens the converter; MainViewModel passes its ConverterViewModel as viewModel.
 */
namespace InputMethod.Presentation
{
    public interface ICodeMapConverterLauncher
    {
        void Launch(object viewModel);
    }
}
