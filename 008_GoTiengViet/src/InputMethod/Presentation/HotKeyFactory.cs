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
            return _scheme.Switch();
        }

        public IHotKeyItem GetDeleteWordHotKey()
        {
            return _scheme.DeleteWord();
        }

        public IHotKeyItem GetUndoHotKey()
        {
            return _scheme.Undo();
        }

        public IHotKeyItem GetClearStateHotKey()
        {
            return _scheme.ClearState();
        }

        public IHotKeyItem GetAcceptSuggestionHotKey()
        {
            return _scheme.AcceptSuggestion();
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
