/*
 * Builds a word processor and a typing controller, feeds standard input to an in-memory keyboard
 * one key at a time, and prints the resulting buffer as UTF-8. The first two arguments pick the
 * key map and the code table, and each falls back to a default. Hot keys are matched by name, so a
 * {name} token in the input presses the hot key with that name.
 */
using System;
using System.Text;
using GoTiengViet;
using GoTiengViet.Utils;
using VietnameseInput;
using VietnameseInput.Stubs;

namespace Typing
{
    /// <summary>
    /// Types the keys read from standard input through the typing chain as the app builds it, on
    /// the stubs/ keyboard, and prints the text. Usage: Typing.exe [key map] [code table].
    /// In the input, {bs} is Backspace, {esc} Escape, {switch}, {delete}, {undo} and {clear} the
    /// hot keys; a line break is Enter.
    /// </summary>
    static class Program
    {
        static readonly string[] HotKeyNames = { "switch", "delete", "undo", "clear" };

        /// <summary>
        /// Gives the controller name-based hot keys and ignores input-mode changes; no
        /// accept-suggestion or toggle-macro key is supplied.
        /// </summary>
        sealed class HotKeys : IHotKeyFactory, IInputModeSetter
        {
            public IHotKeyItem GetSwitchHotKey() { return new NamedHotKey("switch"); }
            public IHotKeyItem GetDeleteWordHotKey() { return new NamedHotKey("delete"); }
            public IHotKeyItem GetUndoHotKey() { return new NamedHotKey("undo"); }
            public IHotKeyItem GetClearStateHotKey() { return new NamedHotKey("clear"); }
            public IHotKeyItem GetAcceptSuggestionHotKey() { return null; }
            public IHotKeyItem GetToggleMacroHotKey() { return null; }
            public IHotKeyItem Create() { return new NamedHotKey("convert"); }
            public void SetInputMode(InputMode mode) { }
        }

        static int Main(string[] args)
        {
            string keyMapName = args.Length > 0 ? args[0] : GoTiengVietUtils.DefaultInputMethod;
            string codeMapName = args.Length > 1 ? args[1] : BangMa.Unicode;
            var keyMap = GoTiengVietUtils.GetKeyMappingStorage(null).GetKeyFunction(keyMapName);
            var codeMap = BangMa.GetBangMaStorage(null).GetBangMa(codeMapName);
            // && binds tighter than ||, so a missing code table is allowed only when Unicode is
            // chosen: a null table with the Unicode name passes, and a null table with any other
            // name fails.
            if (keyMap == null || codeMap == null && codeMapName != BangMa.Unicode)
            {
                Console.Error.WriteLine("Unknown key map or code table: " + keyMapName + ", " + codeMapName);
                return 1;
            }

            var processor = new WordProcessor(new DictionaryUtils(), DictionaryFile.Read(), null) { KeyMap = keyMap };
            var keyboard = new TextBufferKeyboard();
            var hotKeys = new HotKeys();
            var controller = new TypingController(processor, keyboard, hotKeys, new NullSuggestionService(), hotKeys)
            {
                IsEnabled = true,
                CodeMap = codeMap
            };

            string input = Console.In.ReadToEnd().Replace("\r\n", "\n");
            for (int i = 0; i < input.Length; i++)
            {
                // A { followed later by a } starts a token; otherwise end is -1 and name stays
                // null.
                int end = input[i] == '{' ? input.IndexOf('}', i) : -1;
                string name = end > 0 ? input.Substring(i + 1, end - i - 1) : null;
                // An unknown name such as {x} falls to the last branch, so only the { is typed and
                // the rest follows as plain characters.
                if (name == "bs" || name == "esc")
                    keyboard.Press(name == "bs" ? '\b' : '\x1b');
                else if (Array.IndexOf(HotKeyNames, name) >= 0)
                    keyboard.PressHotKey(new NamedHotKey(name));
                else
                {
                    keyboard.Press(input[i]);
                    continue;
                }
                // Jumps to the }, so the loop's i++ moves past the token, e.g. {bs} starting at 4
                // ends at 7 and reading resumes at 8.
                i = end;
            }
            Console.OutputEncoding = new UTF8Encoding(false);
            Console.Write(keyboard.Text.ToString());
            return 0;
        }
    }
}
