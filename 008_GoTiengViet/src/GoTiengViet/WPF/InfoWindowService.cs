using System.Windows;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class InfoWindowService : InputMethod.Presentation.IAboutWindowLauncher
	{

		/// <summary>
		/// Each call opens a new non-modal window; earlier ones stay open.
		/// </summary>
		public void Launch(object o) {
			new GoTiengViet.WPF.Views.CustomWindow() { Content = new GoTiengViet.WPF.Views.AboutWindowContent(), DataContext = new GoTiengViet.WPF.ViewModels.VersionViewModel(), Owner = o as Window }.ShowDialog();
		}
	}
}
