using System;
using System.Text;
using MineLor.Interop.Enums;

namespace GoTiengViet.Win32
{
    /// <summary>
    /// A key with its modifiers; VK.NONE means the modifiers alone.
    /// </summary>
    public sealed class HotKey : IEquatable<HotKey>
    {
        public HotKey(MOD modifier, VK key)
        {
            Modifier = modifier;
            Key = key;
        }

        public MOD Modifier { get; private set; }

        public VK Key { get; private set; }

        /// <summary>
        /// The stored form, e.g. "MOD_CONTROL, MOD_SHIFT|V", which Parse reads back.
        /// </summary>
        public string GetData()
        {
            return Modifier + "|" + Key;
        }

        public static HotKey Parse(string data)
        {
            string[] parts = data.Split('|');
            return new HotKey((MOD)Enum.Parse(typeof(MOD), parts[0]), (VK)Enum.Parse(typeof(VK), parts[1]));
        }

        public bool Equals(HotKey other)
        {
            return other != null && other.Modifier == Modifier && other.Key == Key;
        }

        /// <summary>
        /// The text shown for the hot key, e.g. "Ctrl + Shift + V".
        /// </summary>
        public override string ToString()
        {
            StringBuilder text = new StringBuilder();
            string[] names = { "Ctrl", "Shift", "Alt", "Win" };
            MOD[] flags = { MOD.MOD_CONTROL, MOD.MOD_SHIFT, MOD.MOD_ALT, MOD.MOD_WIN };
            for (int i = 0; i < flags.Length; i++)
                if ((Modifier & flags[i]) != 0)
                    text.Append(text.Length > 0 ? " + " : "").Append(names[i]);
            if (Key != VK.NONE)
                text.Append(text.Length > 0 ? " + " : "").Append(Key);
            return text.ToString();
        }
    }
}
