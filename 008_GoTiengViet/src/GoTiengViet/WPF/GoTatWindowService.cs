using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class GoTatWindowService : IGoTatWindowService
	{

		/// <summary>
		/// Shows a new non-modal shorthand window bound to the given object.
		/// </summary>
		public void Open(object o) {
			new GoTatWindow() { DataContext = o }.Show();
		}
	}
}
