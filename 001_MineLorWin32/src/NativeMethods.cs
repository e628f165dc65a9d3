using System;
using System.Runtime.InteropServices;
using System.Text;
using A;
using MineLor.Interop.Enums;

namespace MineLor.Win32
{
	/// <summary>
	/// Standard clipboard formats. Registered formats, which have names, lie above CF_NONTEXT_TYPE.
	/// </summary>
	public enum ClipboardFormat : uint
	{
		CLIPBRD_ZERO = 0,
		Text = 1,
		UnicodeText = 13,
		CF_NONTEXT_TYPE = 0xC000
	}

	/// <summary>
	/// The token information classes queried through GetTokenInformation.
	/// </summary>
	public enum TokenInformationClass
	{
		TokenElevationType = 18
	}

	/// <summary>
	/// A rectangle in pixels, edges inclusive of Left and Top.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;

		public int Width
		{
			get { return Right - Left; }
		}

		public int Height
		{
			get { return Bottom - Top; }
		}

		public void OffsetBy(int x, int y)
		{
			Left += x;
			Right += x;
			Top += y;
			Bottom += y;
		}
	}

	/// <summary>
	/// A GUI thread's active, focus and caret windows and the caret's rectangle in the caret
	/// window's client coordinates.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public sealed class GUITHREADINFO
	{
		public int cbSize = Marshal.SizeOf(typeof(GUITHREADINFO));
		public int flags;
		public IntPtr hwndActive;
		public IntPtr hwndFocus;
		public IntPtr hwndCapture;
		public IntPtr hwndMenuOwner;
		public IntPtr hwndMoveSize;
		public IntPtr hwndCaret;
		public RECT rcCaret;
	}

	/// <summary>
	/// kernel32 global memory, which the clipboard hands out and takes.
	/// </summary>
	public static class MemoryMethods
	{
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern IntPtr GlobalAlloc(GlobalAllocFlags flags, IntPtr bytes);

		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern IntPtr GlobalLock(IntPtr memory);

		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool GlobalUnlock(IntPtr memory);

		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern IntPtr GlobalSize(IntPtr memory);
	}

	/// <summary>
	/// user32, kernel32 and advapi32 declarations shared by the clipboard, elevation and hook code.
	/// </summary>
	public static class NativeMethods
	{
		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool OpenClipboard(IntPtr hWndNewOwner);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool CloseClipboard();

		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool EmptyClipboard();

		[DllImport("user32.dll", SetLastError = true)]
		public static extern IntPtr SetClipboardData(ClipboardFormat uFormat, IntPtr hMem);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern IntPtr GetClipboardData(ClipboardFormat uFormat);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern ClipboardFormat EnumClipboardFormats(ClipboardFormat format);

		[DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
		public static extern int GetClipboardFormatName(ClipboardFormat format, StringBuilder formatName, int maxCount);

		public delegate IntPtr HookProc(int nCode, IntPtr wParam, IntPtr lParam);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern IntPtr SetWindowsHookEx(HookType hookType, HookProc callback, IntPtr module, uint threadId);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool UnhookWindowsHookEx(IntPtr hook);

		[DllImport("user32.dll")]
		public static extern IntPtr CallNextHookEx(IntPtr hook, int nCode, IntPtr wParam, IntPtr lParam);

		[DllImport("user32.dll")]
		public static extern bool GetKeyboardState([Out] KeyState[] keyState);

		[DllImport("user32.dll", EntryPoint = "keybd_event")]
		public static extern void SendKeyboardInput(byte key, byte scanCode, KeyEventFlags flags, IntPtr extraInfo);

		public static void SendKeyboardInput(VK key, byte scanCode, KeyEventFlags flags, IntPtr extraInfo)
		{
			SendKeyboardInput((byte)key, scanCode, flags, extraInfo);
		}

		[DllImport("user32.dll", SetLastError = true)]
		public static extern bool GetGUIThreadInfo(uint threadId, [In, Out] GUITHREADINFO info);

		/// <summary>
		/// Turns the point at the start of the rectangle (Left, Top) from client to screen
		/// coordinates.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern bool ClientToScreen(IntPtr window, ref RECT point);

		[DllImport("user32.dll")]
		public static extern IntPtr GetForegroundWindow();

		[DllImport("user32.dll")]
		public static extern uint MapVirtualKey(uint code, uint mapType);

		[DllImport("kernel32.dll")]
		public static extern IntPtr GetCurrentProcess();

		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool CloseHandle(IntPtr hObject);

		[DllImport("advapi32.dll", SetLastError = true)]
		public static extern bool OpenProcessToken(IntPtr processHandle, TokenAccessRights desiredAccess, ref IntPtr tokenHandle);

		[DllImport("advapi32.dll", SetLastError = true)]
		public static extern bool GetTokenInformation(IntPtr tokenHandle, TokenInformationClass tokenInformationClass, IntPtr tokenInformation, int tokenInformationLength, ref int returnLength);
	}
}
