/*
 * Checks the TypingController on a TextBufferKeyboard: what typed and erased keys leave in the
 * buffer, how the switch hot key flips Vietnamese typing and input mode, and the delete-word,
 * undo, clear and added hot keys. Each Type call returns the whole buffer so far.
 */
using A;
using GoTiengViet.Utils;
using VietnameseInput;
using VietnameseInput.Stubs;
using Xunit;

namespace Tests.Input
{
	public class TypingControllerTests
	{
		[Fact]
		public void TypedKeysReplaceTheRightTail()
		{
			TypingChain chain = new TypingChain("Telex");
			Assert.True(chain.Keyboard.IsStarted);
			Assert.Equal("tiếng việt\n", chain.Type("tieengs vieetj\n"));
			// dd gives đ, f puts a grave tone on a, and backspace removes that whole accented
			// letter.
			Assert.Equal("tiếng việt\nđ", chain.Type("ddaf\b"));

			TypingChain tcvn3 = new TypingChain("VNI");
			tcvn3.Controller.CodeMap = BangMa.GetBangMaStorage(null).GetBangMa("TCVN3 (ABC)");
			Assert.Equal("ti\u00d5ng vi\u00d6t", tcvn3.Type("tie61ng vie65t"));
			// With the TCVN3 code map, each backspace removes one output character.
			Assert.Equal("ti\u00d5ng vi\u00d6", tcvn3.Type("\b"));
			Assert.Equal("ti\u00d5ng vi", tcvn3.Type("\b"));
		}

		[Fact]
		public void SwitchHotKeyTurnsVietnameseOffAndOn()
		{
			TypingChain chain = new TypingChain("Telex");
			chain.Controller.InputProcessor.Macros = new[] { new ReplaceRule("vn", "Việt Nam") };
			chain.Type("vieetj");
			// Each press toggles Vietnamese typing, and the key is reported as not consumed.
			Assert.False(chain.Keyboard.PressHotKey(TypingChain.Switch));
			Assert.False(chain.Controller.IsEnabled);
			Assert.Equal(InputMode.English, chain.Mode);
			Assert.Equal("việt abc", chain.Type(" abc"));
			chain.Keyboard.PressHotKey(TypingChain.Switch);
			// Back on, but j after abc stays a plain letter.
			Assert.Equal("việt abcj", chain.Type("j"));

			chain.Keyboard.PressHotKey(TypingChain.Switch);
			Assert.Equal("việt abcj vn ", chain.Type(" vn "));
			chain.Controller.IsMacroEnabledWhenDisabled = true;
			// Keys stay literal while off, yet the macro expands once IsMacroEnabledWhenDisabled
			// is set.
			Assert.Equal("việt abcj vn aa Việt Nam ", chain.Type("aa vn "));

			chain.Keyboard.PressHotKey(TypingChain.Switch);
			Assert.Equal(InputMode.Vietnamese, chain.Mode);
			Assert.EndsWith("Việt Nam â", chain.Type("aa"));
		}

		[Fact]
		public void DeleteWordUndoClearAndAddedHotKeys()
		{
			TypingChain chain = new TypingChain("Telex");
			chain.Type("xin chaof");
			Assert.True(chain.Keyboard.PressHotKey(TypingChain.Undo));
			// Undo brings back the keys as typed.
			Assert.Equal("xin chaof", chain.Keyboard.Text.ToString());
			Assert.True(chain.Keyboard.PressHotKey(TypingChain.DeleteWord));
			Assert.Equal("xin ", chain.Keyboard.Text.ToString());

			chain.Type("a");
			Assert.False(chain.Keyboard.PressHotKey(TypingChain.Clear));
			// After Clear, the second a no longer joins the first into â.
			Assert.Equal("xin aa", chain.Type("a"));

			int runs = 0;
			NamedHotKey convert = new NamedHotKey("convert");
			Assert.False(chain.Keyboard.PressHotKey(convert));
			chain.Controller.AddHotKey(new HotKeyBinding(convert, () => ++runs > 0));
			// Once bound, the key is handled and the action runs once.
			Assert.True(chain.Keyboard.PressHotKey(convert));
			Assert.Equal(1, runs);
		}
	}
}
