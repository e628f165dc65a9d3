using System;

namespace MineLor.Interop.Enums
{
	/// <summary>
	/// Windows virtual-key codes.
	/// </summary>
	public enum VK
	{
		NONE = 0,
		BACK = 0x08,
		TAB = 0x09,
		RETURN = 0x0D,
		SHIFT = 0x10,
		CONTROL = 0x11,
		MENU = 0x12,
		CAPITAL = 0x14,
		ESCAPE = 0x1B,
		SPACE = 0x20,
		PRIOR = 0x21,
		NEXT = 0x22,
		END = 0x23,
		HOME = 0x24,
		LEFT = 0x25,
		UP = 0x26,
		DOWN = 0x28,
		DELETE = 0x2E,
		V = 0x56,
		LWIN = 0x5B,
		RWIN = 0x5C,
		NUMPAD0 = 0x60,
		NUMPAD9 = 0x69,
		F1 = 0x70,
		F9 = 0x78,
		F12 = 0x7B,
		NUMLOCK = 0x90,
		SCROLL = 0x91,
		LSHIFT = 0xA0,
		RSHIFT = 0xA1,
		LCONTROL = 0xA2,
		RCONTROL = 0xA3,
		LMENU = 0xA4,
		RMENU = 0xA5
	}

	/// <summary>
	/// One byte of the 256-byte keyboard state: the high bit is down, the low bit toggled.
	/// </summary>
	[Flags]
	public enum KeyState : byte
	{
		None = 0,
		Toggled = 0x01,
		Down = 0x80
	}

	public enum HookType
	{
		WH_KEYBOARD_LL = 13,
		WH_MOUSE_LL = 14
	}

	/// <summary>
	/// keybd_event flags: a press, or a release.
	/// </summary>
	public enum KeyEventFlags
	{
		iKeyDown = 0,
		iKeyUp = 0x02
	}

	[Flags]
	public enum GlobalAllocFlags
	{
		GMEM_MOVEABLE = 0x0002,
		GMEM_DDESHARE = 0x2000
	}
}
