using System.Collections.Generic;
using GoTiengViet.Utils;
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
			Assert.Equal(new[] { "DisplayString", "HasShift" }, changed);

			item.HasControl = false;
			Assert.Equal(new HotKey(MOD.MOD_SHIFT, VK.V), item.HotKey);
		}

		[Fact]
		public void HotKeyItemsCompareByTheirKeys()
		{
			IHotKeyItem item = new HotKeyItem(new HotKey(MOD.MOD_ALT | MOD.MOD_WIN, VK.F9));
			Assert.True(item.Equals(new HotKeyItem(new HotKey(MOD.MOD_WIN | MOD.MOD_ALT, VK.F9))));
			Assert.False(item.Equals(new HotKeyItem(new HotKey(MOD.MOD_ALT, VK.F9))));
			Assert.False(item.Equals(null));
			Assert.Contains(item, new IHotKeyItem[] { null, new HotKeyItem(new HotKey(MOD.MOD_ALT | MOD.MOD_WIN, VK.F9)) });
		}

		[Fact]
		public void TextFormParsesBack()
		{
			HotKeyItem item = new HotKeyItem(new HotKey(MOD.MOD_CONTROL | MOD.MOD_SHIFT, VK.NONE));
			string text = item.ToText();
			HotKeyItem other = new HotKeyItem(new HotKey(MOD.MOD_NONE, VK.TAB));
			other.FromText(text);
			Assert.Equal(item.HotKey, other.HotKey);
			Assert.Equal("Ctrl + Shift", other.ToString());
		}

		[Fact]
		public void DefaultSchemeBlocksItsCombinations()
		{
			DefaultHotkeyScheme scheme = new DefaultHotkeyScheme();
			Assert.Equal(new HotKey(MOD.MOD_ALT | MOD.MOD_CONTROL, VK.NONE), ((HotKeyItem)scheme.Off()).HotKey);
			Assert.Equal(new HotKey(MOD.MOD_ALT, VK.BACK), ((HotKeyItem)scheme.Escaping()).HotKey);
			Assert.Equal(new HotKey(MOD.MOD_CONTROL | MOD.MOD_SHIFT, VK.NONE), ((HotKeyItem)scheme.Composing()).HotKey);
			Assert.Equal(new HotKey(MOD.MOD_CONTROL, VK.NONE), ((HotKeyItem)scheme.Referencing()).HotKey);
			Assert.Equal(new HotKey(MOD.MOD_NONE, VK.TAB), ((HotKeyItem)scheme.Backspacing()).HotKey);
			Assert.Equal(new HotKey(MOD.MOD_ALT | MOD.MOD_CONTROL, VK.F9), ((HotKeyItem)scheme.Exit()).HotKey);
			Assert.NotSame(scheme.Exit(), scheme.Exit());
		}

		[Fact]
		public void ClipboardConverterConvertsPlainText()
		{
			PlatformClipboard clipboard = new PlatformClipboard { CodeMapStorage = BangMa.GetBangMaStorage(null), AutoDectectSoureCodeMap = true };
			string viqr = "Tie^'ng Vie^.t ra^'t dde.p";
			clipboard.SoureCodeMap = clipboard.DetectCodeMap(viqr);
			Assert.Equal("VIQR", clipboard.SoureCodeMap);
			Assert.Equal("Tiếng Việt rất đẹp", clipboard.Convert(viqr));
		}
	}
}
