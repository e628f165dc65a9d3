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
			NP.B(IntPtr.Zero);
			List<HG> list = new List<HG>(5);
			// Starts from default(HG) and feeds each result back in; stops at the first value not
			// above default(HG).
			for (HG format = NP.A(default(HG)); format > default(HG); format = NP.A(format))
			{
				list.Add(format);
			}
			NP.B();
			return list.ToArray();
		}

		public static bool ContainsFormat(HG format)
		{
			NP.B(IntPtr.Zero);
			for (HG current = NP.A(default(HG)); current > default(HG); current = NP.A(current))
			{
				if (current == format)
				{
					// Repeats NP.B() so this early exit matches the path after the loop.
					NP.B();
					return true;
				}
			}
			NP.B();
			return false;
		}

		public static void SetUnicodeText(string text)
		{
			NP.B(IntPtr.Zero);
			NP.C();
			NP.A(HG.UnicodeText, Marshal.StringToHGlobalAuto(text));
			NP.B();
		}

		public static string GetUnicodeText()
		{
			NP.B(IntPtr.Zero);
			string result = Marshal.PtrToStringAuto(NP.A(HG.UnicodeText));
			NP.B();
			return result;
		}

		public static void SetAnsiText(string text)
		{
			NP.B(IntPtr.Zero);
			NP.C();
			NP.A(HG.Text, Marshal.StringToHGlobalAnsi(text));
			NP.B();
		}
	}
	public sealed class ProcessElevation
	{
		public static KK GetElevationType()
		{
			// Versions below 6 throw before any handle is obtained.
			if (Environment.OSVersion.Version.Major < 6)
			{
				throw new NotSupportedException("Function requires Vista or higher");
			}
			bool flag = false;
			IntPtr intPtr = IntPtr.Zero;
			IntPtr intPtr2 = DM.A();
			if (intPtr2 == IntPtr.Zero)
			{
				throw new Win32Exception();
			}
			if (!WF.A(intPtr2, JK.Query, ref intPtr))
			{
				throw new Win32Exception();
			}
			try
			{
				KK result = KK.Default;
				int num = Marshal.SizeOf(typeof(int));
				IntPtr intPtr3 = Marshal.AllocHGlobal(num);
				try
				{
					int num2 = 0;
					flag = WF.A(intPtr, LK.TokenElevationType, intPtr3, num, ref num2);
					// Throws unless the call succeeded and reported exactly an int's worth, so a
					// short write is never read as a value.
					if (!flag | num != num2)
					{
						throw new Win32Exception();
					}
					result = (KK)Marshal.ReadInt32(intPtr3);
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
				DM.A(intPtr);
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
