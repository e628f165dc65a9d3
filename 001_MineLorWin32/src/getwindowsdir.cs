using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using A;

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
	public sealed class ProcessElevation
	{
		public static KK GetElevationType()
		{
			if (Environment.OSVersion.Version.Major < 6)
			{
				throw new NotSupportedException("Function requires Vista or higher");
			}
			bool succeeded = false;
			IntPtr tokenHandle = IntPtr.Zero;
			IntPtr processHandle = NativeMethods.GetCurrentProcess();
			if (processHandle == IntPtr.Zero)
			{
				throw new Win32Exception();
			}
			if (!NativeMethods.OpenProcessToken(processHandle, IJ.B, ref tokenHandle))
			{
				throw new Win32Exception();
			}
			try
			{
				KK result = KK.A;
				int infoSize = Marshal.SizeOf(typeof(int));
				IntPtr tokenInformation = Marshal.AllocHGlobal(infoSize);
				try
				{
					int returnLength = 0;
					succeeded = NativeMethods.GetTokenInformation(tokenHandle, TokenInformationClass.TokenElevationType, tokenInformation, infoSize, ref returnLength);
					// Throws unless the call succeeded and reported exactly an int's worth, so a
					// short write is never read as a value.
					if (!succeeded | infoSize != returnLength)
					{
						throw new Win32Exception();
					}
					result = (KK)Marshal.ReadInt32(tokenInformation);
				}
				finally
				{
					Marshal.FreeHGlobal(tokenInformation);
				}
				return result;
			}
			finally
			{
				NativeMethods.CloseHandle(tokenHandle);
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
