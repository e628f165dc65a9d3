namespace MineLor.Win32
{
    public static class WinHelper
    {
        public static void SetClipboardText(string text)
        {
            ClipboardHelper.SetUnicodeText(text);
        }

        public static string GetPath()
        {
            return AppPath.GetDirectory();
        }
    }
}
