namespace VietnameseInput
{
    public sealed partial class TypingController
    {
        /// <summary>
        /// Sends the engine's pending "replace this tail with that" to the focused window in the
        /// active code table, then clears it. Its count is how far the caret goes back after the
        /// text.
        /// </summary>
        void ApplyOutput()
        {
            var output = _inputProcessor.MacroContext;
            if (!output.HasContent())
                return;
            int deleteCount;
            string insertText;
            ConvertResult(output, out deleteCount, out insertText);
            _systemInputService.SendText(deleteCount, insertText, output.Count);
            output.Reset();
        }
    }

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
