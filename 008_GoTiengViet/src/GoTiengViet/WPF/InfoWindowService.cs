using System.Windows;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class InfoWindowService : InputMethod.Presentation.IAboutWindowLauncher
	{

		/// <summary>
		/// Each call opens a new modal window owned by the given window.
		/// </summary>
		public void Launch(object owner) {
			new GoTiengViet.WPF.Views.CustomWindow() { Content = new GoTiengViet.WPF.Views.AboutWindowContent(), DataContext = new GoTiengViet.WPF.ViewModels.VersionViewModel(), Owner = owner as Window }.ShowDialog();
		}
	}
}
