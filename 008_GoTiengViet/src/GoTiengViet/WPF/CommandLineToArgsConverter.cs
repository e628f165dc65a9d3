/*
 * Splits one command-line string into its arguments with the Windows shell function
 * CommandLineToArgvW, so quoting and escaping follow the shell's own rules. The native call
 * returns one block of string pointers. GetCommandLineToArgs copies each pointer's string into a
 * managed array and then releases the block with LocalFree.
 */
#region

using System;
using System.Security;
using System.Runtime.InteropServices;
using System.ComponentModel;

#endregion

namespace GoTiengViet.WPF
{
    [SuppressUnmanagedCodeSecurity]
    internal static class CommandLineToArgsConverter
    {
        public delegate IntPtr WndProc(InputMethod.Presentation.NativeMessage uMsg, IntPtr wParam, IntPtr lParam, out bool handled);

        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr CommandLineToArgvW([MarshalAs(UnmanagedType.LPWStr)] string lpCmdLine, out int pNumArgs);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern IntPtr LocalFree(IntPtr hMem);

        public static string[] GetCommandLineToArgs(string commandLine)
        {
            IntPtr ptrToStringArray = IntPtr.Zero;
            try
            {
                int numberOfArgs = 0;
                ptrToStringArray = CommandLineToArgvW(commandLine, out numberOfArgs);
                if (ptrToStringArray == IntPtr.Zero)
                {
                    // A zero pointer means the native call failed and there is no array to read.
                    throw new Win32Exception();
                }

                string[] result = new string[numberOfArgs];
                for (int i = 0; i < numberOfArgs; i++)
                {
                    // Each element is one pointer wide, so element i sits at byte offset i times
                    // the pointer size; in a 64-bit process the third argument (i = 2) is read at
                    // offset 16.
                    IntPtr intPtrArgi = Marshal.ReadIntPtr(ptrToStringArray, i * Marshal.SizeOf(typeof(IntPtr)));
                    result[i] = Marshal.PtrToStringUni(intPtrArgi);
                }

                return result;
            }
            finally
            {
                // Runs on both success and failure; by this point every string has been copied
                // into managed memory, so the native block is no longer needed.
                LocalFree(ptrToStringArray);
            }
        }
    }
}
