/*
 * Identifies the foreground window by its handle and its window class name, which is read through
 * user32. Active takes a fresh snapshot on each call, and IsDifferent compares handles only.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace MineLor.Win32
{
    /// <summary>
    /// The foreground window that keys are typed into.
    /// </summary>
    public sealed class AppInfo
    {
        /// <summary>
        /// None has a zero handle, so it matches a snapshot taken while no window is in the
        /// foreground.
        /// </summary>
        public static readonly AppInfo None = new AppInfo(IntPtr.Zero, string.Empty);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        static extern int GetClassName(IntPtr window, StringBuilder className, int maxCount);

        readonly IntPtr handle;

        AppInfo(IntPtr handle, string className)
        {
            this.handle = handle;
            ClassName = className;
        }

        public string ClassName { get; private set; }

        public bool IsConsole
        {
            // The comparison is exact and case-sensitive against the console window's class name.
            get { return ClassName == "ConsoleWindowClass"; }
        }

        public static AppInfo Active()
        {
            IntPtr window = NativeMethods.GetForegroundWindow();
            StringBuilder className = new StringBuilder(256);
            GetClassName(window, className, className.Capacity);
            return new AppInfo(window, className.ToString());
        }

        /// <summary>
        /// True when the two are different windows; no window yet counts as None.
        /// </summary>
        public static bool IsDifferent(AppInfo first, AppInfo second)
        {
            // A null argument is treated as None, so two nulls count as the same window.
            return (first ?? None).handle != (second ?? None).handle;
        }
    }
}
