using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using A;

namespace MineLor.Win32
{
	public static class ClipboardHelper
	{
		public static HG[] GetFormats()
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			List<HG> list = new List<HG>(5);
			// Starts from default(HG) and feeds each result back in; stops at the first value not
			// above default(HG).
			for (HG format = NativeMethods.EnumClipboardFormats(default(HG)); format > default(HG); format = NativeMethods.EnumClipboardFormats(format))
			{
				list.Add(format);
			}
			NativeMethods.CloseClipboard();
			return list.ToArray();
		}

		public static bool ContainsFormat(HG format)
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			for (HG current = NativeMethods.EnumClipboardFormats(default(HG)); current > default(HG); current = NativeMethods.EnumClipboardFormats(current))
			{
				if (current == format)
				{
					// Repeats NativeMethods.CloseClipboard() so this early exit matches the path after the loop.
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
			NativeMethods.SetClipboardData(HG.UnicodeText, Marshal.StringToHGlobalAuto(text));
			NativeMethods.CloseClipboard();
		}

		public static string GetUnicodeText()
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			// The clipboard hands out a memory handle, which must be locked to be read.
			IntPtr data = NativeMethods.GetClipboardData(HG.UnicodeText);
			string result = Marshal.PtrToStringUni(MemoryMethods.GlobalLock(data));
			MemoryMethods.GlobalUnlock(data);
			NativeMethods.CloseClipboard();
			return result;
		}

		public static void SetAnsiText(string text)
		{
			NativeMethods.OpenClipboard(IntPtr.Zero);
			NativeMethods.EmptyClipboard();
			NativeMethods.SetClipboardData(HG.Text, Marshal.StringToHGlobalAnsi(text));
			NativeMethods.CloseClipboard();
		}
	}
	public sealed class ProcessElevation
	{
		public static ElevationType GetElevationType()
		{
			// Versions below 6 throw before any handle is obtained.
			if (Environment.OSVersion.Version.Major < 6)
			{
				throw new NotSupportedException("Function requires Vista or higher");
			}
			bool flag = false;
			IntPtr intPtr = IntPtr.Zero;
			IntPtr intPtr2 = NativeMethods.GetCurrentProcess();
			if (intPtr2 == IntPtr.Zero)
			{
				throw new Win32Exception();
			}
			if (!NativeMethods.OpenProcessToken(intPtr2, TokenAccessRights.Query, ref intPtr))
			{
				throw new Win32Exception();
			}
			try
			{
				ElevationType result = ElevationType.Default;
				int num = Marshal.SizeOf(typeof(int));
				IntPtr intPtr3 = Marshal.AllocHGlobal(num);
				try
				{
					int num2 = 0;
					flag = NativeMethods.GetTokenInformation(intPtr, LK.TokenElevationType, intPtr3, num, ref num2);
					// Throws unless the call succeeded and reported exactly an int's worth, so a
					// short write is never read as a value.
					if (!flag | num != num2)
					{
						throw new Win32Exception();
					}
					result = (ElevationType)Marshal.ReadInt32(intPtr3);
				}
				finally
				{
					Marshal.FreeHGlobal(intPtr3);
				}
				return result;
			}
			finally
			{
				// Runs whether the query succeeds or throws.
				NativeMethods.CloseHandle(intPtr);
			}
		}
	}
	public sealed class NamedHandle
	{
		private readonly IntPtr handle;

		private readonly string name;

		public string Name
		{
			get
			{
				return name;
			}
		}

		public IntPtr Handle
		{
			get
			{
				return handle;
			}
		}

		public NamedHandle(string name, IntPtr handle)
		{
			this.name = name;
			this.handle = handle;
		}
	}
}
