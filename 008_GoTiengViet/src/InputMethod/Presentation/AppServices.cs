namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Pipes;
    using System.Linq;
    using System.Threading;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Threading;
    using A;
    using GoTiengViet.Win32;
    using Microsoft.Win32;
    using MineLor.Interop.Enums;
    using MineLor.Win32;
    using VietnameseInput;

    /// <summary>
    /// One running instance per user: the first start holds a named mutex and listens on a pipe of
    /// the same name; a later start sends its arguments there, and the first instance's Activate
    /// receives them.
    /// </summary>
    public static class SingleInstance<T> where T : Application, IActivationHandler
    {
        private static Mutex _mutex;
        private static Thread _listener;

        public static bool Acquire(string name)
        {
            string uniqueName = name + "_" + Environment.UserName;
            bool created;
            var mutex = new Mutex(true, uniqueName, out created);
            if (!created)
            {
                mutex.Dispose();
                SendArguments(uniqueName);
                return false;
            }

            _mutex = mutex;
            // After a Release and a new Acquire the listener from the first Acquire still runs.
            if (_listener == null)
            {
                _listener = new Thread(() => Listen(uniqueName)) { IsBackground = true };
                _listener.Start();
            }
            return true;
        }

        public static void Release()
        {
            if (_mutex != null)
            {
                _mutex.ReleaseMutex();
                _mutex.Dispose();
                _mutex = null;
            }
        }

        private static void SendArguments(string name)
        {
            try
            {
                using (var client = new NamedPipeClientStream(".", name, PipeDirection.Out))
                {
                    client.Connect(3000);
                    using (var writer = new StreamWriter(client))
                    {
                        foreach (string arg in Environment.GetCommandLineArgs().Skip(1))
                        {
                            writer.WriteLine(arg);
                        }
                    }
                }
            }
            catch (TimeoutException)
            {
            }
            catch (IOException)
            {
            }
        }

        private static void Listen(string name)
        {
            while (true)
            {
                var args = new List<string>();
                using (var server = new NamedPipeServerStream(name, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances))
                {
                    server.WaitForConnection();
                    using (var reader = new StreamReader(server))
                    {
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            args.Add(line);
                        }
                    }
                }

                var application = Application.Current as T;
                if (application != null)
                {
                    application.Dispatcher.BeginInvoke((Action)(() => application.Activate(args)));
                }
            }
        }
    }

    public static class ArgumentsHelper
    {
        public static bool Contains(IEnumerable<string> args, string argument)
        {
            return args.Any(arg => string.Equals(arg, argument, StringComparison.OrdinalIgnoreCase));
        }
    }

    /// <summary>
    /// The current user's Run key, which starts programs at sign-in.
    /// </summary>
    public static class StartupRegistry
    {
        private const string RunKey = @"Software\Microsoft\Windows\CurrentVersion\Run";

        private static string CommandLine(string path, string arguments)
        {
            return string.Format("\"{0}\" {1}", path, arguments);
        }

        public static bool IsRegistered(string name, string path, string arguments)
        {
            using (var key = Registry.CurrentUser.OpenSubKey(RunKey))
            {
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
                    key.DeleteValue(name, false);
                }
            }
        }
    }

    public interface IExitService
    {
        void Exit();
    }

    public sealed class ExitService : IExitService
    {
        public void Exit()
        {
            Application.Current.Shutdown();
        }
    }

    public interface IShutdownService
    {
        void Shutdown();
    }

    /// <summary>
    /// At exit, takes the keyboard and mouse hooks off.
    /// </summary>
    public sealed class ShutdownService : IShutdownService
    {
        private readonly ISystemInputService _systemInputService;

        public ShutdownService(ISystemInputService systemInputService)
        {
            _systemInputService = systemInputService;
        }

        public void Shutdown()
        {
            _systemInputService.Stop();
        }
    }

    public interface IProcessWatcher
    {
        bool IsEnabled { get; set; }
    }

    /// <summary>
    /// While on, turns Vietnamese typing off while Visual Studio, which does not take Unicode
    /// input, is the foreground program, and back on when it is left.
    /// </summary>
    public sealed class ProcessWatcher : IProcessWatcher
    {
        private static readonly string[] ToolProcesses = { "devenv" };

        private readonly TypingController _typingController;
        private readonly DispatcherTimer _timer;
        private bool _paused;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern uint GetWindowThreadProcessId(IntPtr window, out uint processId);

        public ProcessWatcher(TypingController typingController)
        {
            _typingController = typingController;
            _timer = new DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Background, (sender, e) => Check(), Dispatcher.CurrentDispatcher);
            _timer.Stop();
        }

        [MineLor.SettingMember]
        public bool IsEnabled
        {
            get { return _timer.IsEnabled; }
            set
            {
                _timer.IsEnabled = value;
                if (!value)
                {
                    Resume();
                }
            }
        }

        private void Check()
        {
            uint processId;
            GetWindowThreadProcessId(NativeMethods.GetForegroundWindow(), out processId);
            string name;
            try
            {
                name = System.Diagnostics.Process.GetProcessById((int)processId).ProcessName;
            }
            catch (ArgumentException)
            {
                return;
            }

            if (ToolProcesses.Contains(name, StringComparer.OrdinalIgnoreCase))
            {
                if (!_paused && _typingController.IsEnabled)
                {
                    _paused = true;
                    _typingController.IsEnabled = false;
                }
            }
            else
            {
                Resume();
            }
        }

        private void Resume()
        {
            if (_paused)
            {
                _paused = false;
                _typingController.IsEnabled = true;
            }
        }
    }

    public interface IIconSource
    {
        ImageSource Icon { get; }
    }

    /// <summary>
    /// The program's icon, shown on its windows.
    /// </summary>
    public sealed class ApplicationIcon : IIconSource
    {
        private ApplicationIcon(ImageSource icon)
        {
            Icon = icon;
        }

        public ImageSource Icon { get; private set; }

        public static ApplicationIcon Load()
        {
            return new ApplicationIcon(new BitmapImage(new Uri("pack://application:,,,/Icons/V.ico")));
        }
    }

    /// <summary>
    /// The typing hot keys, at first those of the default scheme, and the converter's hot key,
    /// which starts unset until one is chosen; all are kept in the settings by their owners.
    /// </summary>
    public sealed class HotKeyFactory : IHotKeyFactory
    {
        private readonly DefaultHotkeyScheme _scheme = new DefaultHotkeyScheme();

        public IHotKeyItem GetSwitchHotKey()
        {
            return _scheme.Off();
        }

        public IHotKeyItem GetDeleteWordHotKey()
        {
            return _scheme.Backspacing();
        }

        public IHotKeyItem GetUndoHotKey()
        {
            return _scheme.Escaping();
        }

        public IHotKeyItem GetClearStateHotKey()
        {
            return _scheme.Composing();
        }

        public IHotKeyItem GetAcceptSuggestionHotKey()
        {
            return _scheme.Referencing();
        }

        public IHotKeyItem GetToggleMacroHotKey()
        {
            return null;
        }

        public IHotKeyItem Create()
        {
            return new HotKeyItem(new HotKey(MOD.MOD_NONE, VK.NONE));
        }
    }

    /// <summary>
    /// The clipboard text that the %c macro code types.
    /// </summary>
    public sealed class ClipboardTextProvider : ITextProvider
    {
        public string GetText()
        {
            return ClipboardHelper.GetUnicodeText();
        }
    }

    public sealed class KeyMapManagerLauncher : IKeyMapManagerLauncher
    {
        public void Launch(object window)
        {
            ((Window)window).ShowDialog();
        }
    }

    public sealed class CodeMapConverterLauncher : ICodeMapConverterLauncher
    {
        public void Launch(object viewModel)
        {
            new GoTiengViet.WPF.Views.CodeMapConverterWindow { DataContext = viewModel }.Show();
        }
    }
}
