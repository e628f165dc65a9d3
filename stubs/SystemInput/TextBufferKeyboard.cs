// Stand-in for the OS keyboard and the focused window, for running the typing chain off Windows: on
// Windows the ISystemInputService is the low-level keyboard hook (007 KeyboardHook). This one
// raises KeyDown for each key it is given, HotKeyPressed for a registered hot key, and applies
// SendText (delete N characters, insert text) and every key that is not cancelled to a text buffer.
using System;
using System.Collections.Generic;
using System.Text;

namespace VietnameseInput.Stubs
{
    /// <summary>
    /// A hot key known by its name; two with the same name are the same hot key.
    /// </summary>
    public sealed class NamedHotKey : IHotKeyItem
    {
        public readonly string Name;

        public NamedHotKey(string name)
        {
            Name = name;
        }

        public bool Equals(IHotKeyItem other)
        {
            NamedHotKey named = other as NamedHotKey;
            return named != null && named.Name == Name;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as IHotKeyItem);
        }

        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }
    }

    public sealed class TextBufferKeyboard : ISystemInputService
    {
        /// <summary>
        /// Windows virtual-key codes, which the typing controller compares keys with.
        /// </summary>
        static readonly VirtualKeyCodes Codes = new VirtualKeyCodes
        {
            Escape = 0x1B, Backspace = 0x08, Space = 0x20, Tab = 0x09, Enter = 0x0D, NumpadEnter = 0x10D,
            PageUp = 0x21, PageDown = 0x22, Home = 0x24, Down = 0x28, End = 0x23, Up = 0x26, FirstSuggestionKey = 0x30, LastSuggestionKey = 0x39
        };

        readonly List<IHotKeyItem> hotKeys = new List<IHotKeyItem>();

        public readonly StringBuilder Text = new StringBuilder();

        public event EventHandler<KeyInputEventArgs> KeyDown;
        public event EventHandler<KeyInputEventArgs> KeyUp;
        public event EventHandler<MouseHookEventArgs> MouseMove;
        public event EventHandler<MouseHookEventArgs> MouseButtonDown;
        public event EventHandler<MouseHookEventArgs> MouseWheel;
        public event EventHandler FocusLost;
        public event EventHandler<HotKeyEventArgs> HotKeyPressed;

        public bool IsShiftKeyDown { get; set; }

        public bool IsStarted { get; private set; }

        public void Start()
        {
            IsStarted = true;
        }

        public void Stop()
        {
            IsStarted = false;
        }

        public VirtualKeyCodes GetKeyCodes()
        {
            return Codes;
        }

        public void RegisterHotKeys(params IHotKeyItem[] keys)
        {
            hotKeys.AddRange(keys);
        }

        public void SendText(int deleteCount, string text, int caretBack)
        {
            Text.Length -= Math.Min(deleteCount, Text.Length);
            Text.Append(text);
        }

        /// <summary>
        /// Presses a registered hot key; returns whether a handler took it.
        /// </summary>
        public bool PressHotKey(IHotKeyItem hotKey)
        {
            if (!IsStarted || !hotKeys.Contains(hotKey) || HotKeyPressed == null)
                return false;
            HotKeyEventArgs args = new HotKeyEventArgs(new[] { hotKey });
            HotKeyPressed(this, args);
            return args.Cancel;
        }

        /// <summary>
        /// Presses a key that types nothing, such as an arrow or paging key; returns whether a
        /// handler took it.
        /// </summary>
        public bool PressKey(int keyCode)
        {
            KeyInputEventArgs args = new KeyInputEventArgs(new KeyInfo(keyCode, '\0', false, false));
            if (IsStarted && KeyDown != null)
                KeyDown(this, args);
            return args.Cancel;
        }

        /// <summary>
        /// Presses a key: '\b' Backspace, '\n' Enter, '\t' Tab, '\x1b' Escape, a digit key or any
        /// other character typed as it is. A key that no handler cancels reaches the buffer.
        /// </summary>
        public void Press(char key)
        {
            int code = key == '\b' ? Codes.Backspace : key == '\n' ? Codes.Enter : key == '\t' ? Codes.Tab
                : key == '\x1b' ? Codes.Escape : char.ToUpperInvariant(key);
            KeyInputEventArgs args = new KeyInputEventArgs(new KeyInfo(code, char.IsControl(key) ? '\0' : key, false, false));
            if (IsStarted && KeyDown != null)
                KeyDown(this, args);
            if (args.Cancel)
                return;
            if (key == '\b')
                Text.Length -= Math.Min(1, Text.Length);
            else if (key != '\x1b')
                Text.Append(key);
        }
    }
}
