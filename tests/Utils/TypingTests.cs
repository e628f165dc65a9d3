using System;
using A;
using GoTiengViet.Utils;
using Xunit;

namespace Tests.Utils
{
	public class TypingTests
	{
		[Theory]
		[InlineData("Telex", "tieengs vieetj ", "tiếng việt ")]
		[InlineData("Telex", "Vieetj Nam", "Việt Nam")]
		[InlineData("Telex", "dduwowngf mawtj nowi", "đường mặt nơi")]
		[InlineData("Telex 2", "[ ]ng ", "ơ ưng ")]
		[InlineData("VNI", "tie61ng vie65t d9u7o72ng ", "tiếng việt đường ")]
		[InlineData("Telex", "tuyeetj nguwowif thuowr", "tuyệt người thuở")]
		public void TypesVietnamese(string keyMap, string keys, string expected)
		{
			Assert.Equal(expected, new Typist(keyMap).Type(keys));
		}

		[Fact]
		public void ToneTypedEarlyMovesToTheRightVowel()
		{
			Assert.Equal("hòa thuận", new Typist("Telex").Type("hofa thuaanj"));
			Assert.Equal("thuyền", new Typist("Telex").Type("thuyfeen"));
			Typist newStyle = new Typist("Telex");
			newStyle.Processor.UseAlternativeTonePlacing = true;
			Assert.Equal("hoà thuỷ", newStyle.Type("hofa thuyr"));
		}

		[Fact]
		public void BackspaceUndoDeleteWordAndReset()
		{
			Typist typist = new Typist("Telex");
			Assert.Equal("tiế", typist.Type("tieengs\b\b"));
			Assert.Equal("tiếng", typist.Type("ng"));

			typist = new Typist("Telex");
			typist.Type("tieengs");
			typist.Processor.ClearLastMacro();
			typist.Apply();
			Assert.Equal("tieengs", typist.Text.ToString());

			typist.Type(" vieetj");
			typist.Processor.RestoreLastWord();
			typist.Apply();
			Assert.Equal("tieengs ", typist.Text.ToString());

			typist = new Typist("Telex");
			typist.Type("a");
			typist.Processor.Reset();
			Assert.Equal("aa", typist.Type("a"));
		}

		[Fact]
		public void MisspelledWordsComeBackAsTyped()
		{
			Assert.Equal("windows ", new Typist("Telex").Type("windows "));
			Typist kept = new Typist("Telex");
			kept.Processor.RestoreMisspelledWord = false;
			Assert.NotEqual("windows ", kept.Type("windows "));

			Typist checkedWords = new Typist("Telex");
			checkedWords.Processor.CheckSpellingUsingDictionary = true;
			Assert.Equal("huyn tiếng ", checkedWords.Type("huyn tieengs "));
		}

		[Fact]
		public void ShortcutInitialsFinalsAndStopTone()
		{
			Typist typist = new Typist("Telex");
			typist.Processor.IsInitialSyllableMacroEnabled = true;
			typist.Processor.IsFinalSyllableMacroEnabled = true;
			Assert.Equal("phai giang thanh thich ", typist.Type("fai jag thah thik "));

			Typist sac = new Typist("Telex");
			sac.Processor.TuThemDauSac = true;
			Assert.Equal("các bạn ", sac.Type("cac banj "));
		}

		[Fact]
		public void ContinuousWordsSplitAfterAMarkedWord()
		{
			Typist typist = new Typist("Telex");
			typist.Processor.AllowContinuousWords = true;
			Assert.Equal("tiếngviệt", typist.Type("tieengsvieetj"));
		}

		[Fact]
		public void MacrosExpandOnWordEnd()
		{
			Typist typist = new Typist("Telex");
			typist.Processor.Macros = new[] { new ReplaceRule("vn", "Việt Nam"), new ReplaceRule("ngay", "%d") };
			Assert.Equal("Việt Nam VIỆT NAM Việt Nam ", typist.Type("vn VN Vn "));

			typist.Processor.IgnoreMacroCase = false;
			Assert.EndsWith("VN ", typist.Type("VN "));

			typist.Processor.IsAdvancedMacroEnabled = true;
			Assert.EndsWith(DateTime.Now.ToString("d/MM/yyyy") + " ", typist.Type("ngay "));

			typist.Processor.Macros = new[] { new ReplaceRule("vn", "Việt Nam"), new ReplaceRule("qg", "%vn %x 100%%") };
			Assert.EndsWith("Việt Nam x 100% ", typist.Type("qg "));
		}
	}
}
