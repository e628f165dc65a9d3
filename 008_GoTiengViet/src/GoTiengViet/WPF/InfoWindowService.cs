using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class InfoWindowService : IInfoWindowService
	{

		/// <summary>
		/// Each call opens a new non-modal window; earlier ones stay open.
		/// </summary>
		public void Open(object o) {
			new InfoWindow() { DataContext = o }.Show();
		}
	}
}
