using System.IO;
using System.Reflection;

namespace MineLor
{
	public static class AppPath
	{
		public static string GetDirectory() => Path.GetDirectoryName(GetLocation());

		public static string GetLocation()
		{
			// The entry assembly is null when hosted from unmanaged code, so the executing
			// assembly is used then.
			if (Assembly.GetEntryAssembly() == null)
			{
				return Assembly.GetExecutingAssembly().Location;
			}
			return Assembly.GetEntryAssembly().Location;
		}
	}
}
