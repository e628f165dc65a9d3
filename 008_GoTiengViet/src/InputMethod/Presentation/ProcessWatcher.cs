/*
 * Polls the foreground window once a second on the dispatcher and pauses the typing controller
 * while a listed tool process has focus. Check finds the process that owns the foreground window.
 * It then either pauses typing, recording that in _paused, or calls Resume. Resume turns typing
 * back on only if this watcher was the one that turned it off. Setting IsEnabled to false stops
 * the timer and resumes typing at once.
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Linq;
    using System.Windows.Threading;
    using MineLor.Win32;
    using VietnameseInput;

    /// <summary>
    /// While on, turns Vietnamese typing off while Visual Studio, which does not take Unicode
    /// input, is the foreground program, and back on when it is left.
    /// </summary>
    public sealed class ProcessWatcher : IProcessWatcher
    {
        private static readonly string[] ToolProcesses = { "devenv" };

        private readonly TypingController _typingController;
        private readonly DispatcherTimer _timer;
        /// <summary>
        /// True only while typing is off because of this watcher, so Resume never turns on typing
        /// that the user switched off.
        /// </summary>
        private bool _paused;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern uint GetWindowThreadProcessId(IntPtr window, out uint processId);

        public ProcessWatcher(TypingController typingController)
        {
            _typingController = typingController;
            _timer = new DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Background, (sender, e) => Check(), Dispatcher.CurrentDispatcher);
            // The constructor that takes a callback starts the timer, so it is stopped here until
            // IsEnabled turns it on.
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
                // The process can exit between the two calls, and GetProcessById then throws; that
                // tick is skipped.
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
}
