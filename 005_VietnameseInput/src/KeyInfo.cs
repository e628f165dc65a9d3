/*
 * Read-only record of one key press, as carried by KeyInputEventArgs: its virtual key code, which
 * SuggestionService compares to system key codes, its character, and modifier and numpad flags.
 */
using System;

namespace VietnameseInput
{
    public sealed class KeyInfo
    {
        /// <summary>
        /// Set only by the constructor; private setters keep every value fixed after creation.
        /// </summary>
        int _keyCode;
        Char _keyChar;
        Boolean _isModifierKey;
        Boolean _isNumpadKey;

        public KeyInfo(Int32 keyCode, Char keyChar, Boolean isModifierKey, Boolean isNumpadKey)
        {
            this.KeyCode = keyCode;
            this.KeyChar = keyChar;
            this.IsModifierKey = isModifierKey;
            this.IsNumpadKey = isNumpadKey;
        }

        public Int32 KeyCode
        {
            get { return _keyCode; }
            private set { _keyCode = value; }
        }

        public Char KeyChar
        {
            get { return _keyChar; }
            private set { _keyChar = value; }
        }

        public Boolean IsModifierKey
        {
            get { return _isModifierKey; }
            private set { _isModifierKey = value; }
        }

        public Boolean IsNumpadKey
        {
            get { return _isNumpadKey; }
            private set { _isNumpadKey = value; }
        }
    }
}
