/*
 * Checks HotKeyItem: editing its key and modifier flags, the display string and change events that
 * result, and equality by the wrapped HotKey.
 */
using System.Collections.Generic;
using GoTiengViet.Win32;
using MineLor.Interop.Enums;
using VietnameseInput;
using Xunit;

namespace Tests.Win32
{
	public class HotKeyTests
	{
		[Fact]
		public void HotKeyItemEditsKeyAndModifiers()
		{
			HotKeyItem item = new HotKeyItem(new HotKey(MOD.MOD_CONTROL, VK.NONE));
			List<string> changed = new List<string>();
			item.PropertyChanged += (s, e) => changed.Add(e.PropertyName);

			item.SetKey(VK.V);
			item.HasShift = true;
			Assert.True(item.HasControl && item.HasShift);
			Assert.False(item.HasAlt || item.HasWin);
			Assert.Equal("Ctrl + Shift + V", item.DisplayString);
			// SetKey raises no PropertyChanged; only the modifier setter does.
			Assert.Equal(new[] { "HasShift" }, changed);

			item.HasControl = false;
			Assert.Equal(new HotKey(MOD.MOD_SHIFT, VK.V), item.HotKey);
		}

		[Fact]
		public void HotKeyItemsCompareByTheirKeys()
		{
			IHotKeyItem item = new HotKeyItem(new HotKey(MOD.MOD_ALT | MOD.MOD_WIN, VK.F9));
			// Items are equal when key and modifier flags match, whatever order the flags were
			// combined in.
			Assert.True(item.Equals(new HotKeyItem(new HotKey(MOD.MOD_WIN | MOD.MOD_ALT, VK.F9))));
			Assert.False(item.Equals(new HotKeyItem(new HotKey(MOD.MOD_ALT, VK.F9))));
		}
	}
}
