namespace InputMethod.Presentation
{
    using A;
    using MineLor.Win32;

    /// <summary>
    /// The clipboard text that the %c macro code types.
    /// </summary>
    public sealed class ClipboardTextProvider : ITextProvider
    {
        public string GetText()
        {
            return ClipboardHelper.GetUnicodeText();
        }
    }
}
