namespace GoTiengViet.Win32
{
    /// <summary>
    /// The hot keys that are kept from other programs.
    /// </summary>
    public interface HotkeyScheme
    {
        VietnameseInput.IHotKeyItem Switch();
        VietnameseInput.IHotKeyItem Undo();
        VietnameseInput.IHotKeyItem ClearState();
        VietnameseInput.IHotKeyItem AcceptSuggestion();
        VietnameseInput.IHotKeyItem DeleteWord();
        VietnameseInput.IHotKeyItem Exit();
    }
}
