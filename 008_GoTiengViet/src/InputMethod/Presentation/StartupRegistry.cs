/*
 * Adds, removes and checks a program's entry under the current user's Run registry key, stored as
 * a quoted path followed by arguments.
 */
namespace InputMethod.Presentation
{
    using System;
    using Microsoft.Win32;

    /// <summary>
    /// The current user's Run key, which starts programs at sign-in.
    /// </summary>
    public static class StartupRegistry
    {
        private const string RunKey = @"Software\Microsoft\Windows\CurrentVersion\Run";

        private static string CommandLine(string path, string arguments)
        {
            // E.g. path X.exe with arguments -s gives the path in double quotes followed by -s, so
            // spaces inside the path stay part of it.
            return string.Format("\"{0}\" {1}", path, arguments);
        }

        public static bool IsRegistered(string name, string path, string arguments)
        {
            using (var key = Registry.CurrentUser.OpenSubKey(RunKey))
            {
                // A missing key or a non-string value counts as not registered, and the comparison
                // ignores case.
                return key != null && CommandLine(path, arguments).Equals(key.GetValue(name) as string, StringComparison.OrdinalIgnoreCase);
            }
        }

        public static void SetRegistered(string name, bool registered, string path, string arguments)
        {
            using (var key = Registry.CurrentUser.CreateSubKey(RunKey))
            {
                if (registered)
                {
                    key.SetValue(name, CommandLine(path, arguments));
                }
                else
                {
                    // Passing false means a value that is already missing is not an error.
                    key.DeleteValue(name, false);
                }
            }
        }
    }
}
