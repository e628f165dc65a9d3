/*
 * Checks that the built-in key maps list the default input method, and how one Telex entry is
 * formatted.
 */
using System.Collections.Generic;
using A;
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
			Assert.Contains(GoTiengVietUtils.DefaultInputMethod, storage.GetDefaultInputMethodList());
			// Each entry prints as the key, a tab and its description.
			Assert.Equal("j\tDấu nặng", GoTiengVietUtils.ToString(new Dictionary<char, KeyFunctionValue> { { 'j', storage.GetKeyFunction("Telex")['j'] } }));
		}
	}
}
