/*
 * Holds the key codes, supplied by the system input service, that the typing controller compares
 * each pressed key against.
 */
namespace VietnameseInput
{
    public sealed class VirtualKeyCodes
    {
        public int Escape; public int Backspace; public int Space; public int Tab;
        public int Enter; public int NumpadEnter; public int PageUp; public int PageDown;
        public int Home; public int Down; public int End; public int Up;
        public int FirstSuggestionKey; public int LastSuggestionKey;
    }
}
