/*
 * Assembles a TypingController the way the application does, over a TextBufferKeyboard, so typed
 * keys and their output can be read back as plain text. The chain itself answers the controller's
 * hot key and input-mode queries with fixed NamedHotKey values and records the last mode it was
 * set to.
 */
using System;
using GoTiengViet;
using GoTiengViet.Utils;
using VietnameseInput;
using VietnameseInput.Stubs;

namespace Tests.Input
{
	/// <summary>
	/// The typing chain as the app joins it, on the stubs/ keyboard, with named hot keys.
	/// </summary>
	public sealed class TypingChain : IHotKeyFactory, IInputModeSetter
	{
		/// <summary>
		/// Static, so tests press the same instances the controller was given.
		/// </summary>
		public static readonly NamedHotKey Switch = new NamedHotKey("switch"), DeleteWord = new NamedHotKey("delete"),
			Undo = new NamedHotKey("undo"), Clear = new NamedHotKey("clear"), Accept = new NamedHotKey("accept");

		public readonly TextBufferKeyboard Keyboard = new TextBufferKeyboard();
		public readonly TypingController Controller;
		public InputMode Mode = InputMode.Vietnamese;

		public TypingChain(string keyMap, Func<TypingChain, ISuggestionService> suggestions = null)
		{
			WordProcessor processor = new WordProcessor(new DictionaryUtils(), DictionaryFile.Read(), null);
			processor.KeyMap = GoTiengVietUtils.GetKeyMappingStorage(null).GetKeyFunction(keyMap);
			// The chain is passed twice, as hot key factory and as input-mode setter; without a
			// factory, suggestions fall back to NullSuggestionService.
			Controller = new TypingController(processor, Keyboard, this, suggestions == null ? new NullSuggestionService() : suggestions(this), this) { IsEnabled = true };
		}

		public string Type(string keys)
		{
			foreach (char key in keys)
				Keyboard.Press(key);
			// Returns the whole buffer, not just what these keys added.
			return Keyboard.Text.ToString();
		}

		public IHotKeyItem GetSwitchHotKey() { return Switch; }
		public IHotKeyItem GetDeleteWordHotKey() { return DeleteWord; }
		public IHotKeyItem GetUndoHotKey() { return Undo; }
		public IHotKeyItem GetClearStateHotKey() { return Clear; }
		public IHotKeyItem GetAcceptSuggestionHotKey() { return Accept; }
		/// <summary>
		/// No key is bound for toggling macros.
		/// </summary>
		public IHotKeyItem GetToggleMacroHotKey() { return null; }
		public IHotKeyItem Create() { return new NamedHotKey("convert"); }
		public void SetInputMode(InputMode mode) { Mode = mode; }
	}
}
