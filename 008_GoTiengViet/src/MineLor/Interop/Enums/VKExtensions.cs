namespace MineLor.Interop.Enums
{
    public static class VKExtensions
    {
        /// <summary>
        /// The character the key types without modifiers, or '\0' for none.
        /// </summary>
        public static char ToChar(VK key)
        {
            return (char)(MineLor.Win32.NativeMethods.MapVirtualKey((uint)key, 2) & 0xFFFF);
        }
    }
}
