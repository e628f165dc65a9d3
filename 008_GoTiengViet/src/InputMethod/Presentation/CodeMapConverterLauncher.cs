/*
 * Opens the code map converter window without blocking, using the given object as its data
 * context.
 */
namespace InputMethod.Presentation
{
    public sealed class CodeMapConverterLauncher : ICodeMapConverterLauncher
    {
        public void Launch(object viewModel)
        {
            new GoTiengViet.WPF.Views.CodeMapConverterWindow { DataContext = viewModel }.Show();
        }
    }
}
