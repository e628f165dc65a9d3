namespace MineLor.Interop.Enums
{
    public static class KeyConstants
    {
        /// <summary>
        /// The keys that only modify another key.
        /// </summary>
        public static readonly VK[] ModifierKeys =
        {
            VK.SHIFT, VK.CONTROL, VK.MENU, VK.LSHIFT, VK.RSHIFT, VK.LCONTROL, VK.RCONTROL, VK.LMENU, VK.RMENU, VK.LWIN, VK.RWIN
        };
    }
}
