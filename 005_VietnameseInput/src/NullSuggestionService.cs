namespace VietnameseInput
{
    /// <summary>
    /// The suggestion service used when suggestions are off: TypingController keeps no reference
    /// to it.
    /// </summary>
    public sealed class NullSuggestionService : ISuggestionService
    {
        public bool IsNull
        {
            get { return true; }
        }

        public bool IsSuggestionEnabled
        {
            get { return false; }
            set { }
        }

        public event System.EventHandler<SuggestionAcceptedEventArgs> InsertTextEvent
        {
            add { }
            remove { }
        }

        public void HideSuggestions() { }

        public void HandleKeyDown(KeyInputEventArgs e) { }

        public void SaveUsedKeywords() { }

        public void UpdateFilters(string[] filters) { }

        public void HandleMouseMove(MouseHookEventArgs e) { }
    }
}
