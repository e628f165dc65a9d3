/*
 * Wraps system-wide keyboard and mouse input: it raises cancelable key, mouse and hot-key events,
 * registers hot keys and sends replacement text.
 */
using System;

namespace VietnameseInput
{
    public interface ISystemInputService
    {
        event EventHandler<KeyInputEventArgs> KeyDown;
        event EventHandler<KeyInputEventArgs> KeyUp;
        event EventHandler<MouseHookEventArgs> MouseMove;
        event EventHandler<MouseHookEventArgs> MouseButtonDown;
        event EventHandler<MouseHookEventArgs> MouseWheel;
        bool IsShiftKeyDown { get; }
        void Start();
        void Stop();
        event EventHandler FocusLost;
        /// <summary>
        /// Supplies the key codes that handlers compare against, such as Up, PageDown and the
        /// F1-F12 suggestion range.
        /// </summary>
        VirtualKeyCodes GetKeyCodes();
        void RegisterHotKeys(params IHotKeyItem[] hotKeys);
        event EventHandler<HotKeyEventArgs> HotKeyPressed;
        void SendText(int deleteCount, String text, int caretBack);
    }
}
