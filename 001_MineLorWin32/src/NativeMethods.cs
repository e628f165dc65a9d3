using System;
using System.Runtime.InteropServices;
using A;

namespace MineLor.Win32
{
	/// <summary>
	/// Standard clipboard formats. Registered formats, which have names, lie above CF_NONTEXT_TYPE.
	/// </summary>
	public enum HG : uint
	{
		CLIPBRD_ZERO = 0,
		Text = 1,
		UnicodeText = 13,
		CF_NONTEXT_TYPE = 0xC000
	}

	/// <summary>
	/// The token information classes queried through GetTokenInformation.
	/// </summary>
	public enum LK
	{
		TokenElevationType = 18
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
		public static extern IntPtr SetClipboardData(HG uFormat, IntPtr hMem);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern IntPtr GetClipboardData(HG uFormat);

		[DllImport("user32.dll", SetLastError = true)]
		public static extern HG EnumClipboardFormats(HG format);

		[DllImport("kernel32.dll")]
		public static extern IntPtr GetCurrentProcess();

		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool CloseHandle(IntPtr hObject);

		[DllImport("advapi32.dll", SetLastError = true)]
		public static extern bool OpenProcessToken(IntPtr processHandle, IJ desiredAccess, ref IntPtr tokenHandle);

		[DllImport("advapi32.dll", SetLastError = true)]
		public static extern bool GetTokenInformation(IntPtr tokenHandle, LK tokenInformationClass, IntPtr tokenInformation, int tokenInformationLength, ref int returnLength);
	}
}
