namespace InputMethod.Presentation
{
    using GoTiengViet.Win32;
    using MineLor.Interop.Enums;
    using VietnameseInput;

    /// <summary>
    /// The typing hot keys, at first those of the default scheme, and the converter's hot key,
    /// which starts unset until one is chosen; all are kept in the settings by their owners.
    /// </summary>
    public sealed class HotKeyFactory : IHotKeyFactory
    {
        private readonly DefaultHotkeyScheme _scheme = new DefaultHotkeyScheme();

        public IHotKeyItem GetSwitchHotKey()
        {
            return _scheme.Off();
        }

        public IHotKeyItem GetDeleteWordHotKey()
        {
            return _scheme.Backspacing();
        }

        public IHotKeyItem GetUndoHotKey()
        {
            return _scheme.Escaping();
        }

        public IHotKeyItem GetClearStateHotKey()
        {
            return _scheme.Composing();
        }

        public IHotKeyItem GetAcceptSuggestionHotKey()
        {
            return _scheme.Referencing();
        }

        public IHotKeyItem GetToggleMacroHotKey()
        {
            return null;
        }

        public IHotKeyItem Create()
        {
            return new HotKeyItem(new HotKey(MOD.MOD_NONE, VK.NONE));
        }
    }
}
