using System;

namespace GoTiengViet.Utils
{
    /// <summary>
    /// Flags: the values are powers of two so they can be combined.
    /// </summary>
    [Flags]
    public enum UpperLowerCase
    {
        None = 0,
        LowerCase = 1,
        UpperCase = 2,
        Sentense = 4,
        FirstWord = 8
    }
}
