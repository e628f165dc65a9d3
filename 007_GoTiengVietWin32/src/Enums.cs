using System;

namespace MineLor.Interop.Enums
{
    /// <summary>
    /// Hot-key modifiers, with the values of RegisterHotKey's MOD_* flags.
    /// </summary>
    [Flags]
    public enum MOD
    {
        MOD_NONE = 0,
        MOD_ALT = 0x1,
        MOD_CONTROL = 0x2,
        MOD_SHIFT = 0x4,
        MOD_WIN = 0x8
    }

    /// <summary>
    /// The window messages the low-level keyboard and mouse hooks receive.
    /// </summary>
    public enum WM
    {
        WM_KEYDOWN = 0x100,
        WM_KEYUP = 0x101,
        WM_SYSKEYDOWN = 0x104,
        WM_SYSKEYUP = 0x105,
        WM_MOUSEMOVE = 0x200,
        WM_LBUTTONDOWN = 0x201,
        WM_RBUTTONDOWN = 0x204,
        WM_MBUTTONDOWN = 0x207,
        WM_MOUSEWHEEL = 0x20A
    }
}
