/*
 * Tests the file-backed stores against a temporary folder: options saving, restoring and reset,
 * macros kept in GoTat.txt, and custom key maps. Options marks members with SettingMember,
 * including hot keys with a private setter or with no setter at all, and marks a nested object
 * with SettingProperty. Dispose deletes the folder afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using A;
using GoTiengViet.Win32;
using GoTiengViet.WPF;
using GoTiengViet.WPF.ViewModels;
using InputMethod.Presentation;
using MineLor;
using MineLor.Interop.Enums;
using VietnameseInput;
using Xunit;

namespace Tests.App
{
	public class AppStoreTests : IDisposable
	{
		sealed class TempFolder : IFolderProvider
		{
			public string Folder { get; set; }
		}

		public sealed class Options
		{
			public Options()
			{
				Key = new HotKeyItem(new HotKey(MOD.MOD_NONE, VK.NONE));
				Fixed = new HotKeyItem(new HotKey(MOD.MOD_NONE, VK.NONE));
				Tabs = new VisibleTabsViewModel();
			}

			[SettingMember]
			public bool On { get; set; }

			[SettingMember]
			public string Name { get; set; }

			[SettingMember]
			public HotKeyItem Key { get; private set; }

			[SettingMember]
			public IHotKeyItem Fixed { get; }

			[SettingProperty]
			public VisibleTabsViewModel Tabs { get; private set; }
		}

		/// <summary>
		/// A new GUID per instance, and xUnit builds one instance per test, so tests never share
		/// files.
		/// </summary>
		readonly TempFolder folder = new TempFolder { Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) };

		public void Dispose()
		{
			if (Directory.Exists(folder.Folder))
				Directory.Delete(folder.Folder, true);
		}

		[Fact]
		public void SettingsRoundTripAndReset()
		{
			OptionsStorage store = new OptionsStorage(folder);
			Options saved = new Options { On = true, Name = "Telex 2" };
			// Fixed has no setter, so on the next line its existing item is filled in place.
			saved.Key.FromText(new HotKey(MOD.MOD_CONTROL | MOD.MOD_SHIFT, VK.F9).GetData());
			((HotKeyItem)saved.Fixed).FromText(new HotKey(MOD.MOD_ALT, VK.BACK).GetData());
			saved.Tabs[2] = true;
			saved.Tabs.SelectedIndex = 2;
			// Before any save, restoring the section returns false.
			Assert.False(store.RestoreOptions(new Options(), "Main"));
			store.SaveOptions(saved, "Main");

			Options restored = new Options();
			Assert.True(store.RestoreOptions(restored, "Main"));
			Assert.True(restored.On);
			Assert.Equal("Telex 2", restored.Name);
			Assert.Equal(saved.Key.HotKey, restored.Key.HotKey);
			Assert.Equal(new HotKey(MOD.MOD_ALT, VK.BACK), ((HotKeyItem)restored.Fixed).HotKey);
			// Only tab 2 was switched on, yet tab 0 comes back visible as well, giving 0 and 2.
			Assert.Equal(new[] { 0, 2 }, restored.Tabs.VisibleTabs);
			Assert.Equal(2, restored.Tabs.SelectedIndex);
			// Options are kept per section name, so another name finds nothing.
			Assert.False(store.RestoreOptions(new Options(), "Other"));

			store.RestoreDefaultOptions();
			// Resetting to defaults removes the saved section.
			Assert.False(store.RestoreOptions(new Options(), "Main"));
		}

		[Fact]
		public void MacrosAreKeptInGoTat()
		{
			MacroFileStore macros = new MacroFileStore(folder);
			Assert.Empty(macros.GetMacros());
			macros.SetMacros(new[] { new ReplaceRule("vn", "Việt Nam"), new ReplaceRule("hn", "Hà Nội") });
			// A line with no tab is appended; reading still yields just the two rules, in their
			// saved order.
			File.AppendAllText(Path.Combine(folder.Folder, "GoTat.txt"), "no tab here\n");

			ReplaceRule[] read = new MacroFileStore(folder).GetMacros();
			Assert.Equal(2, read.Length);
			Assert.Equal("vn", read[0].Replace);
			Assert.Equal("Hà Nội", read[1].By);
		}

		[Fact]
		public void KeyMapRepositorySavesCustomMaps()
		{
			KeyMapRepository repository = new KeyMapRepository(folder);
			// The built-in names are listed before any custom map is saved.
			Assert.Equal(new[] { "Telex", "Telex 2", "VNI" }, repository.GetKeyMapNames());
			Assert.Null(repository.GetKeyMap("Mine"));
			// In Telex, the j key maps to DauNang.
			Assert.Equal(GoTiengViet.Core.BasicKeyFunction.DauNang, BasicKeyFunction(repository.GetKeyMap("Telex"), 'j'));

			repository.SaveKeyMaps(new Dictionary<string, Dictionary<char, KeyFunctionValue>>
			{
				{ "Telex v1.2", new Dictionary<char, KeyFunctionValue> { { 'q', new KeyFunctionValue(GoTiengViet.Core.BasicKeyFunction.DauSac) } } },
				{ "VNI", new Dictionary<char, KeyFunctionValue> { { 'x', new KeyFunctionValue(GoTiengViet.Core.BasicKeyFunction.DauHuyen) } } }
			});
			KeyMapRepository reread = new KeyMapRepository(folder);
			Assert.Contains("Telex v1.2", reread.GetKeyMapNames());
			// Both saved names come back as custom maps, in this order.
			Assert.Equal(new[] { "Telex v1.2", "VNI" }, reread.GetCustomKeyMapNames());
			Assert.False(reread.GetKeyMap("VNI").ContainsKey('x'));
			Assert.Equal(GoTiengViet.Core.BasicKeyFunction.DauSac, BasicKeyFunction(reread.GetKeyMap("Telex v1.2"), 'q'));
		}

		/// <summary>
		/// Reads the function stored for a key; a missing key makes the indexer throw
		/// KeyNotFoundException.
		/// </summary>
		static object BasicKeyFunction(Dictionary<char, KeyFunctionValue> keyMap, char key)
		{
			return keyMap[key].GetValue();
		}
	}
}
