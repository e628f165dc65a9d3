using System;
using System.Collections.Generic;
using System.IO;
using A;
using GoTiengViet.Core;
using GoTiengViet.Utils;
using Xunit;

namespace Tests.Utils
{
	public class KeyMapTests
	{
		[Fact]
		public void ListsAndReadsBuiltInMaps()
		{
			EditableKeyMappingStorage storage = GoTiengVietUtils.GetKeyMappingStorage(null);
			Assert.Equal(new[] { "Telex", "Telex 2", "VNI" }, storage.GetInputMethodList());
			Assert.Contains(GoTiengVietUtils.DefaultInputMethod, storage.GetDefaultInputMethodList());

			Dictionary<char, KeyFunctionValue> vni = storage.GetKeyFunction("VNI");
			Assert.Equal(BasicKeyFunction.DauNang, vni['5'].GetValue());
			Assert.Null(storage.GetKeyFunction("Unknown"));
			Assert.Equal("j\tDấu nặng", GoTiengVietUtils.ToString(new Dictionary<char, KeyFunctionValue> { { 'j', storage.GetKeyFunction("Telex")['j'] } }));
		}

		[Fact]
		public void SavesCustomMapsAndReadsThemBack()
		{
			EditableKeyMappingStorage storage = GoTiengVietUtils.GetKeyMappingStorage(null);
			storage.SetInputMethodList(new Dictionary<string, Dictionary<char, KeyFunctionValue>>
			{
				{ "Mine", new Dictionary<char, KeyFunctionValue> { { 'q', new KeyFunctionValue(BasicKeyFunction.DauSac) }, { '\'', new KeyFunctionValue("ươ") } } },
				{ "VNI", new Dictionary<char, KeyFunctionValue> { { 'x', new KeyFunctionValue(BasicKeyFunction.DauHuyen) } } }
			});
			string path = Path.GetTempFileName();
			try
			{
				GoTiengVietUtils.InputMethodsStringToFile(path, storage.CustomSettingTree);
				EditableKeyMappingStorage reread = GoTiengVietUtils.GetKeyMappingStorage(path);
				Assert.Equal(new[] { "Mine", "Telex", "Telex 2", "VNI", "VNI" }, reread.GetInputMethodList());
				Dictionary<char, KeyFunctionValue> mine = reread.GetKeyFunction("Mine");
				Assert.Equal(BasicKeyFunction.DauSac, mine['q'].GetValue());
				Assert.Equal("ươ", mine['\''].GetValue());
				Assert.False(reread.GetKeyFunction("VNI").ContainsKey('x'));
			}
			finally
			{
				File.Delete(path);
			}
		}

		[Fact]
		public void BadSyllableTableRowIsRefused()
		{
			global::MineLor.Node table = new global::MineLor.IniFile().Parse("[GhepVan]\r\nCacPAD.Count=1\r\nCacPAD.0=b\r\nCacNA.Count=1\r\nCacNA.0=a\r\nCacPAC.Count=1\r\nCacPAC.0=c\r\nPAD_NA.0=x\r\nNA_PAC.0=").GetNode("GhepVan");
			Assert.Throws<FormatException>(() => DictionaryFile.Read(table));
			table.SetValue("PAD_NA.0", "0");
			Assert.True(DictionaryFile.Read(table).IsValidSyllable("b", "a", null));
		}
	}
}
