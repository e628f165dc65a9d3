namespace VietnameseInput
{
    public interface IHotKeyFactory
    {
        IHotKeyItem GetSwitchHotKey();
        IHotKeyItem GetDeleteWordHotKey();
        IHotKeyItem GetUndoHotKey();
        IHotKeyItem GetClearStateHotKey();
        IHotKeyItem GetAcceptSuggestionHotKey();
        IHotKeyItem GetToggleMacroHotKey();
        /// <summary>
        /// A hot key for a command outside typing, such as the code-table converter.
        /// </summary>
        IHotKeyItem Create();
    }
}
