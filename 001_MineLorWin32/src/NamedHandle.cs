using System;

namespace MineLor.Win32
{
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
