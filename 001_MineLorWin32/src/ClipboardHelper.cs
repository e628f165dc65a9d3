using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace MineLor.Win32
{
	public static class ClipboardHelper
	{
		public static ClipboardFormat[] GetFormats()
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			List<ClipboardFormat> list = new List<ClipboardFormat>(5);
			// Starts from default(ClipboardFormat) and feeds each result back in; stops at the first value not
			// above default(ClipboardFormat).
			for (ClipboardFormat format = NativeMethods.EnumClipboardFormats(default(ClipboardFormat)); format > default(ClipboardFormat); format = NativeMethods.EnumClipboardFormats(format))
			{
				list.Add(format);
			}
			NativeMethods.CloseClipboard();
			return list.ToArray();
		}

		public static bool ContainsFormat(ClipboardFormat format)
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			for (ClipboardFormat current = NativeMethods.EnumClipboardFormats(default(ClipboardFormat)); current > default(ClipboardFormat); current = NativeMethods.EnumClipboardFormats(current))
			{
				if (current == format)
				{
					NativeMethods.CloseClipboard();
					return true;
				}
			}
			NativeMethods.CloseClipboard();
			return false;
		}

		public static void SetUnicodeText(string text)
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			NativeMethods.EmptyClipboard();
			NativeMethods.SetClipboardData(ClipboardFormat.UnicodeText, Marshal.StringToHGlobalAuto(text));
			NativeMethods.CloseClipboard();
		}

		public static string GetUnicodeText()
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			// The clipboard hands out a memory handle, which must be locked to be read.
			IntPtr data = NativeMethods.GetClipboardData(ClipboardFormat.UnicodeText);
			string result = Marshal.PtrToStringUni(MemoryMethods.GlobalLock(data));
			MemoryMethods.GlobalUnlock(data);
			NativeMethods.CloseClipboard();
			return result;
		}

		public static void SetAnsiText(string text)
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			NativeMethods.EmptyClipboard();
			NativeMethods.SetClipboardData(ClipboardFormat.Text, Marshal.StringToHGlobalAnsi(text));
			NativeMethods.CloseClipboard();
		}
	}
}
