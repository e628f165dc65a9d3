/*
 * Checks typed key sequences against expected Vietnamese text through TypingChain, under several
 * key maps and InputProcessor options. The options covered are tone placement, restoring
 * misspelled words, shortcut initials and finals, continuous words and macros.
 */
using System;
using A;
using Tests.Input;
using Xunit;

namespace Tests.Utils
{
	public class TypingTests
	{
		[Theory]
		[InlineData("Telex", "Vieetj Nam", "Việt Nam")]
		[InlineData("Telex", "dduwowngf mawtj nowi", "đường mặt nơi")]
		[InlineData("Telex 2", "[ ]ng aa] tiee[ ", "ơ ưng aa] tiee[ ")]
		[InlineData("VNI", "d9u7o72ng boong2 ", "đường boòng ")]
		[InlineData("Telex", "tuyeetj nguwowif thuowr", "tuyệt người thuở")]
		[InlineData("Telex", "quyts quyfnh quaoj giuij booongf ", "quýt quỳnh quạo giụi boòng ")]
		public void TypesVietnamese(string keyMap, string keys, string expected)
		{
			Assert.Equal(expected, new TypingChain(keyMap).Type(keys));
		}

		[Fact]
		public void ToneTypedEarlyMovesToTheRightVowel()
		{
			// A tone typed early moves as more letters arrive: to a in hòa, and to ê in thuyền.
			Assert.Equal("hòa thuận", new TypingChain("Telex").Type("hofa thuaanj"));
			Assert.Equal("thuyền", new TypingChain("Telex").Type("thuyfeen"));
			TypingChain newStyle = new TypingChain("Telex");
			newStyle.Controller.InputProcessor.UseAlternativeTonePlacing = true;
			// Alternative placing puts the tone on the last vowel, as in hoà and thuỷ.
			Assert.Equal("hoà thuỷ", newStyle.Type("hofa thuyr"));
		}

		[Fact]
		public void MisspelledWordsComeBackAsTyped()
		{
			// windows is not a syllable, so it comes back as typed.
			Assert.Equal("windows ", new TypingChain("Telex").Type("windows "));
			TypingChain kept = new TypingChain("Telex");
			kept.Controller.InputProcessor.RestoreMisspelledWord = false;
			Assert.NotEqual("windows ", kept.Type("windows "));

			TypingChain checkedWords = new TypingChain("Telex");
			checkedWords.Controller.InputProcessor.CheckSpellingUsingDictionary = true;
			Assert.Equal("huyn tiếng ", checkedWords.Type("huyn tieengs "));

			TypingChain erased = new TypingChain("Telex");
			// 11 characters less 8 backspaces leaves ab and a space, and undo does not bring the
			// word back.
			erased.Type("ab windows \b\b\b\b\b\b\b\b");
			erased.Keyboard.PressHotKey(TypingChain.Undo);
			Assert.Equal("ab ", erased.Keyboard.Text.ToString());
			erased.Type("windows ");
			erased.Keyboard.PressHotKey(TypingChain.DeleteWord);
			erased.Keyboard.PressHotKey(TypingChain.Undo);
			// Undo after DeleteWord also leaves ab and a space.
			Assert.Equal("ab ", erased.Keyboard.Text.ToString());
		}

		[Fact]
		public void ShortcutInitialsFinalsAndStopTone()
		{
			TypingChain chain = new TypingChain("Telex");
			chain.Controller.InputProcessor.IsInitialSyllableMacroEnabled = true;
			chain.Controller.InputProcessor.IsFinalSyllableMacroEnabled = true;
			// At the start, f becomes ph and j becomes gi; at the end, g becomes ng, h becomes nh
			// and k becomes ch.
			Assert.Equal("phai giang thanh thich ", chain.Type("fai jag thah thik "));

			TypingChain sac = new TypingChain("Telex");
			sac.Controller.InputProcessor.TuThemDauSac = true;
			// TuThemDauSac adds the sắc tone to cac, which ends in c; banj keeps its own tone.
			Assert.Equal("các bạn ", sac.Type("cac banj "));
		}

		[Fact]
		public void ContinuousWordsSplitAfterAMarkedWord()
		{
			TypingChain chain = new TypingChain("Telex");
			chain.Controller.InputProcessor.AllowContinuousWords = true;
			// After the marked word tiếng, the following keys start a new word.
			Assert.Equal("tiếngviệt", chain.Type("tieengsvieetj"));
		}

		[Fact]
		public void MacrosExpandOnWordEnd()
		{
			TypingChain chain = new TypingChain("Telex");
			chain.Controller.InputProcessor.Macros = new[] { new ReplaceRule("vn", "Việt Nam"), new ReplaceRule("ngay", "%d"), new ReplaceRule("ht", "hoà thuý hoà") };
			// The output follows the typed case of the macro name, and the output of ht is
			// rewritten to the default tone placement.
			Assert.Equal("Việt Nam VIỆT NAM Việt Nam hòa thúy hòa ", chain.Type("vn VN Vn ht "));

			chain.Controller.InputProcessor.IgnoreMacroCase = false;
			// Once case counts, VN no longer matches vn.
			Assert.EndsWith("VN ", chain.Type("VN "));

			chain.Controller.InputProcessor.IsAdvancedMacroEnabled = true;
			// %d expands to today's date.
			Assert.EndsWith(DateTime.Now.ToString("d/MM/yyyy") + " ", chain.Type("ngay "));

			chain.Controller.InputProcessor.Macros = new[] { new ReplaceRule("vn", "Việt Nam"), new ReplaceRule("qg", "%vn %x 100%%") };
			// %vn expands another macro, %x yields x, and %% yields a percent sign.
			Assert.EndsWith("Việt Nam x 100% ", chain.Type("qg "));
		}
	}
}
