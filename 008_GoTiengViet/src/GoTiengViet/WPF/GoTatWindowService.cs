using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class GoTatWindowService : InputMethod.Presentation.IMacroEditorLauncher
	{

		/// <summary>
		/// Shows a new modal shorthand window bound to the given object.
		/// </summary>
		public void Launch(object viewModel) {
			new GoTiengViet.WPF.Views.MacrosWindow() { DataContext = viewModel }.ShowDialog();
		}
	}
}
