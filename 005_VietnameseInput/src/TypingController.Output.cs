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
}
