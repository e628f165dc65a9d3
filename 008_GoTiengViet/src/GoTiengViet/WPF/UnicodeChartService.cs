/*
 * Opens a new modeless Unicode chart window bound to the given object; each call opens another
 * window.
 */
using System.Media;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Effects;
using GoTiengViet.WPF.ViewModels;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF
{
	public sealed class UnicodeChartService : IUnicodeChartService
	{

		public void Open(object o) {
			new GoTiengViet.WPF.Views.UnicodeChart() { DataContext = o }.Show();
		}
	}
}
