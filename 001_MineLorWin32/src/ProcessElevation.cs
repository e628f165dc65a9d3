using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using A;

namespace MineLor.Win32
{
	public sealed class ProcessElevation
	{
		public static ElevationType GetElevationType()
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
			if (!NativeMethods.OpenProcessToken(processHandle, TokenAccessRights.Query, ref tokenHandle))
			{
				throw new Win32Exception();
			}
			try
			{
				ElevationType result = ElevationType.Default;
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
					result = (ElevationType)Marshal.ReadInt32(tokenInformation);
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
}
