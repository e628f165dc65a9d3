using System;
using System.Runtime.InteropServices;
using A;
using MineLor.Interop.Enums;
using MineLor.Win32;
using VietnameseInput;

namespace GoTiengViet.Win32 {
    /// <summary>
    /// The mouse side of the hook, and the hook as the typing controller's system input service.
    /// </summary>
    public sealed partial class KeyboardHook : ISystemInputService {
        public event EventHandler<MouseHookEventArgs> MouseMove;
        public event EventHandler<MouseHookEventArgs> MouseButtonDown;
        public event EventHandler<MouseHookEventArgs> MouseWheel;

        /// <summary>
        /// Raises the mouse events with the pointer's screen position; the wheel delta is the high
        /// word of the mouse data. Mouse input is never swallowed.
        /// </summary>
        private IntPtr MouseHookCallback(int nCode, IntPtr wParam, IntPtr lParam) {
            if (nCode >= 0) {
                WM message = (WM)(int)wParam;
                EventHandler<MouseHookEventArgs> handler = null;
                if (message == WM.WM_MOUSEMOVE) {
                    handler = MouseMove;
                } else if (message == WM.WM_MOUSEWHEEL) {
                    handler = MouseWheel;
                } else if (message == WM.WM_LBUTTONDOWN || message == WM.WM_RBUTTONDOWN || message == WM.WM_MBUTTONDOWN) {
                    handler = MouseButtonDown;
                }
                if (handler != null) {
                    MSLLHOOKSTRUCT data = (MSLLHOOKSTRUCT)Marshal.PtrToStructure(lParam, typeof(MSLLHOOKSTRUCT));
                    int wheelDelta = message == WM.WM_MOUSEWHEEL ? (short)(data.mouseData >> 16) : 0;
                    handler(this, new MouseHookEventArgs(data.x, data.y, wheelDelta));
                }
            }
            return NativeMethods.CallNextHookEx(hMouseHook, nCode, wParam, lParam);
        }

        event EventHandler ISystemInputService.FocusLost {
            add { ContextChanged += value; }
            remove { ContextChanged -= value; }
        }

        event EventHandler<HotKeyEventArgs> ISystemInputService.HotKeyPressed {
            add { KeyDownCallback += value; }
            remove { KeyDownCallback -= value; }
        }

        void ISystemInputService.Start() {
            RegisterHook();
        }

        void ISystemInputService.Stop() {
            UnregisterHook();
        }

        VirtualKeyCodes ISystemInputService.GetKeyCodes() {
            return CreateKeyCodes();
        }

        void ISystemInputService.RegisterHotKeys(params IHotKeyItem[] hotKeys) {
            RegisterHotKeyCallback(hotKeys);
        }

        /// <summary>
        /// Deletes deleteCount characters, types text and moves the caret back by caretBack.
        /// </summary>
        void ISystemInputService.SendText(int deleteCount, string text, int caretBack) {
            ReplaceText(deleteCount, text, caretBack);
        }
    }
}
