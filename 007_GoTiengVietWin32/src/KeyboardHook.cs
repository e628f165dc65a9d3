/*
 * Intercepts system-wide keyboard input through a low-level hook and keeps its own 256-entry
 * key-state table and modifier mask. Each key-down is matched against registered hotkeys, then
 * either given to KeyDown subscribers, who may swallow it, or passed on. ReplaceText sends back
 * backspaces, new text and caret moves while bIsPassingKey makes the callback ignore them. Text
 * with characters above 0xFF may be pasted through the clipboard; ClipboardBackup saves the prior
 * contents and restores them 500 ms after the last paste. RegisterHook must run first, and session
 * switches and resume from sleep re-read the key state.
 */
using MineLor;
using MineLor.Interop.Enums;
using MineLor.Win32;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Timers;
using System.Text;
using VietnameseInput;
using VK = MineLor.Interop.Enums.VK;


namespace GoTiengViet.Win32 {
    public sealed partial class KeyboardHook : KeyboardSimulator, INotifyPropertyChanged {
        private IntPtr hKeyboardHook;
        /// <summary>
        /// Held in a field so the delegate given to SetWindowsHookEx stays reachable for the
        /// garbage collector as long as the native hook may call it.
        /// </summary>
        private NativeMethods.HookProc mKeyboardProc;
        private IntPtr hMouseHook;
        private NativeMethods.HookProc mMouseProc;
        /// <summary>
        /// MOD bits of the left/right modifiers the hook has seen go down and not yet come up.
        /// PressKeyState and ReleaseKeyState maintain it, and ResetKeyboardState clears it.
        /// </summary>
        private MOD mActualModifier;
        /// <summary>
        /// While true, the keyboard callback passes every key straight to the next hook, so keys
        /// injected by this class are not processed again.
        /// </summary>
        private bool bIsPassingKey;
        private Timer mClipboardRestoreTimer;
        private AppInfo mTarget;
        private readonly List<IHotKeyItem> mHotkeys;
        /// <summary>
        /// Set once a normal key or a matched hotkey occurs while modifiers are held, and kept set
        /// after a release while another modifier is still down; while set, a modifier release
        /// fires no modifier-only check. Example: Ctrl down, Shift down, Shift up fires the check
        /// for Ctrl+Shift, then Ctrl up fires nothing.
        /// </summary>
        private bool mCtrlShiftAltStillDownCanOnlyCallOneEvent;
        /// <summary>
        /// The key currently being handled by the callback, readable from the handlers it raises.
        /// It is cleared on exit only when the key was passed on.
        /// </summary>
        private KeyInfo mLastKey;
        private bool bIsKeyDown;
        private bool bIsSlowProgramMode;
        private bool bForceClipboard;
        private bool bSaveRestoreClipboard;
        /// <summary>
        /// Own copy of the keyboard state, indexed by virtual-key code. Keyb.GetKeyChar uses it to
        /// turn codes into characters, and PressHeldModifiers uses it to find held keys.
        /// </summary>
        private readonly KeyState[] mKeyState = new KeyState[256];
        private readonly ClipboardBackup mClipboardBackup = new ClipboardBackup();

        /// <summary>
        /// Indexed by (key - LSHIFT) / 2 over the consecutive codes LSHIFT 0xA0 to RMENU 0xA5. For
        /// example, RCONTROL 0xA3 gives 3 / 2 = 1, which is CONTROL.
        /// </summary>
        private static readonly VK[] mModifierKeys = new VK[] { VK.SHIFT, VK.CONTROL, VK.MENU };
        private static readonly VK[] mModifiersKeysLeftRight = new VK[] { VK.LSHIFT, VK.RSHIFT, VK.LCONTROL, VK.RCONTROL, VK.LMENU, VK.RMENU, VK.LWIN, VK.RWIN };
        /// <summary>
        /// Window classes for which ReplaceText sends one Delete before its backspaces.
        /// </summary>
        private static readonly string[] mDeleteBeforeBackspaceClasses = new string[] { "Chrome_AutocompleteEditView", "EXCEL6" };
        /// <summary>
        /// Window classes that still get clipboard pasting when the target reports itself as a
        /// console.
        /// </summary>
        private static readonly string[] mClipboardOnlyClasses = new string[] { "gdkWindowToplevel", "gdkWindowChild", "{a64c3a50-b714-4e1f-a723-78db57a20a29}" };

        public KeyboardHook() {
            RestoreClipboard = true;
            mHotkeys = new List<IHotKeyItem>();
        }
        public event PropertyChangedEventHandler PropertyChanged;
        public event EventHandler<KeyInputEventArgs> KeyDown;
        public event EventHandler<KeyInputEventArgs> KeyUp;
        public event EventHandler<KeyInputEventArgs> KeyPress;
        public event EventHandler<KeyInputEventArgs> KeyDownPassThrough;
        public event EventHandler<KeyInputEventArgs> KeyUpPassThrough;
        public event EventHandler ContextChanged;
        public event EventHandler<HotKeyEventArgs> KeyDownCallback;
        /// <summary>
        /// Items are appended as given, so registering one item twice makes it appear twice among a
        /// callback's active hotkeys.
        /// </summary>
        public void RegisterHotKeyCallback(params IHotKeyItem[] hotkeys) {
            mHotkeys.AddRange(hotkeys);
        }
        /// <summary>
        /// Replaces typed text: sends backspaceCount backspaces, types newText, then moves the caret
        /// left by the caretBack count. bIsPassingKey is set for the whole sequence so the hook
        /// ignores the keys this method injects.
        /// </summary>
        public void ReplaceText(int backspaceCount, string newText, int caretBack) {
            bIsPassingKey = true;
            VK[] heldModifiers = null;
            // When the tracked mask shows modifiers held, a down event is sent first for each held
            // left/right modifier; the loop at the end sends the matching ups.
            if (mActualModifier != MOD.MOD_NONE) {
                heldModifiers = this.PressHeldModifiers();
            }
            if (backspaceCount > 0) {
                // Applies only when a target program has been recorded.
                if (AppInfo.IsDifferent(mTarget, AppInfo.None) && mDeleteBeforeBackspaceClasses.Contains(mTarget.ClassName)) {
                    Keyb.Send(VK.DELETE);
                }
                Keyb.Send(VK.BACK, backspaceCount);
            }
            if (! String.IsNullOrEmpty(newText)) {
                SendStringBasedOnForegroundProgram(newText);
            }
            if (caretBack > 0) {
                SendKeyRepeatedly(VK.LEFT, caretBack);
            }

            if (heldModifiers != null) {
                foreach (VK key in heldModifiers) {
                    // Skips the up for a modifier whose own key-up is the event being handled,
                    // since that release is already in flight. On a key-down, or with no current
                    // key, every held modifier is released.
                    if (this.bIsKeyDown || this.mLastKey == null || this.mLastKey.KeyCode != (int)key) {
                        Keyb.Up(key, 0);
                    }
                }
            }
            bIsPassingKey = false;
        }

        public bool IsShiftKeyDown {
            get {
                return (mActualModifier & MOD.MOD_SHIFT) == MOD.MOD_SHIFT;
            }
        }

        public void RegisterHook() {
            RegisterKeyboardHook();
            RegisterMouseHook();

            SystemEvents.SessionSwitch += OnSessionSwitch;
            SystemEvents.PowerModeChanged += OnPowerChange;
        }

        public void UnregisterHook() {
            UnregisterKeyboardHook();

            SystemEvents.SessionSwitch -= OnSessionSwitch;
            SystemEvents.PowerModeChanged -= OnPowerChange;
        }


        private void OnPowerChange(object sender, PowerModeChangedEventArgs e) {
            if (e.Mode == PowerModes.Resume) {
                ResetKeyboardState();
            }
        }

        /// <summary>
        /// Every kind of session switch resets state, so modifiers recorded as held before the
        /// switch no longer count as pressed.
        /// </summary>
        private void OnSessionSwitch(object sender, SessionSwitchEventArgs e) {
            ResetKeyboardState();
        }
        #region Hook

        /// <summary>
        /// The key codes the typing controller compares with. The numpad Enter has the Enter code
        /// here, and the suggestion picks run F1 to F12.
        /// </summary>
        public VirtualKeyCodes CreateKeyCodes() {
            VirtualKeyCodes result = new VirtualKeyCodes();
            result.Backspace = (int)VK.BACK;
            result.Space = (int)VK.SPACE;
            result.Escape = (int)VK.ESCAPE;
            result.Tab = (int)VK.TAB;
            result.Enter = (int)VK.RETURN;
            result.NumpadEnter = (int)VK.RETURN;
            result.Down = (int)VK.DOWN;
            result.PageUp = (int)VK.PRIOR;
            result.Home = (int)VK.HOME;
            result.End = (int)VK.END;
            result.Up = (int)VK.UP;
            result.PageDown = (int)VK.NEXT;
            result.FirstSuggestionKey = (int)VK.F1;
            result.LastSuggestionKey = (int)VK.F12;
            return result;
        }
        [SettingMember]
        public bool SlowProgramMode {
            get {
                return bIsSlowProgramMode;
            }
            set {
                bIsSlowProgramMode = value;
            }
        }
        [SettingMember]
        public bool UseClipboard {
            get {
                return bForceClipboard;
            }

            set {
                bForceClipboard = value;
            }
        }
        public bool RestoreClipboard {
            get {
                return bSaveRestoreClipboard;
            }
            set {
                bSaveRestoreClipboard = value;
            }
        }

        /// <summary>
        /// Sets bIsPassingKey, so the callback ignores keys until PausePassKeyEvent clears it.
        /// </summary>
        private void ResumePassKeyEvent() {
            bIsPassingKey = true;
        }

        private void PausePassKeyEvent() {
            bIsPassingKey = false;
        }

        /// <summary>
        /// A second call keeps the existing hook and only resets the tracked state. A failed
        /// install throws Win32Exception with the last Win32 error.
        /// </summary>
        private void RegisterKeyboardHook() {
            if (hKeyboardHook == IntPtr.Zero) {
                mKeyboardProc = new NativeMethods.HookProc(KeyboardHookCallback);
                // Thread id 0 with this module's instance handle makes the low-level hook global
                // rather than tied to one thread.
                IntPtr hInstance = Marshal.GetHINSTANCE(GetType().Module);
                hKeyboardHook = NativeMethods.SetWindowsHookEx(HookType.WH_KEYBOARD_LL, mKeyboardProc, hInstance, 0);
                if (hKeyboardHook == IntPtr.Zero) {
                    int errorCode = Marshal.GetLastWin32Error();
                    throw new Win32Exception(errorCode);
                }
            }
            ResetKeyboardState();
        }

        private void UnregisterKeyboardHook() {
            if (hKeyboardHook != IntPtr.Zero) {
                NativeMethods.UnhookWindowsHookEx(hKeyboardHook);
                hKeyboardHook = IntPtr.Zero;
                mKeyboardProc = null;
            }
            UnregisterMouseHook();
        }

        private void RegisterMouseHook() {
            if (hMouseHook == IntPtr.Zero) {
                mMouseProc = new NativeMethods.HookProc(MouseHookCallback);
                IntPtr hInstance = Marshal.GetHINSTANCE(GetType().Module);
                hMouseHook = NativeMethods.SetWindowsHookEx(HookType.WH_MOUSE_LL, mMouseProc, hInstance, 0);
                if (hMouseHook == IntPtr.Zero) {
                    throw new Win32Exception();
                }
            }
        }

        private void UnregisterMouseHook() {
            if (hMouseHook != IntPtr.Zero) {
                NativeMethods.UnhookWindowsHookEx(hMouseHook);
                hMouseHook = IntPtr.Zero;
                mMouseProc = null;
            }
        }

        /// <summary>
        /// Copies the system keyboard state, then forces Caps Lock, Num Lock and Scroll Lock to
        /// exactly Toggled or None, dropping any Down bit read for them. It also clears the
        /// modifier mask and the single-event flag.
        /// </summary>
        private void ResetKeyboardState() {
            NativeMethods.GetKeyboardState(mKeyState);
            VK[] toggleKeys = new VK[] { VK.CAPITAL, VK.NUMLOCK, VK.SCROLL };
            foreach (VK key in toggleKeys) {
                if (Keyb.GetKeyState(key) == Keyb.KeyStatus.Toggled) {
                    mKeyState[(int)key] = KeyState.Toggled;
                } else {
                    mKeyState[(int)key] = KeyState.None;
                }
            }
            mCtrlShiftAltStillDownCanOnlyCallOneEvent = false;
            mActualModifier = MOD.MOD_NONE;
        }

        private static int LOWORD(int l) {
            return (l & 0xffff);
        }

        private static int HIWORD(int l) {
            return (l >> 16);
        }

        /// <summary>
        /// For nCode &gt;= 0, lParam points to a KBDLLHOOKSTRUCT whose first field is the
        /// virtual-key code, read below.
        /// </summary>
        private IntPtr KeyboardHookCallback(int nCode, IntPtr wParam, IntPtr lParam) {
            if (nCode >= 0 && ! bIsPassingKey) {
                bool increaseBlockedKeysState = false;
                VK vkCode = (VK)Marshal.ReadInt32(lParam);
                char charCode = Keyb.GetKeyChar(vkCode, mKeyState);
                bool isModifierKey = mModifiersKeysLeftRight.Contains(vkCode);
                bool isNumpadKey = ! isModifierKey && (VK.NUMPAD0 <= vkCode && vkCode <= VK.NUMPAD9);
                KeyInfo keyArg = new KeyInfo((int)vkCode, charCode, isModifierKey, isNumpadKey);
                mLastKey = keyArg;
                KeyInputEventArgs keyDownArg = new KeyInputEventArgs(keyArg);
                // Key-down and system key-down are handled alike. A change of foreground program
                // is recorded first and raises ContextChanged.
                if ((int)wParam == (int)WM.WM_KEYDOWN || (int)wParam == (int)WM.WM_SYSKEYDOWN) {
                    bIsKeyDown = true;
                    AppInfo activeProgram = AppInfo.Active();
                    if (AppInfo.IsDifferent(mTarget, activeProgram)) {
                        SetTarget(activeProgram);
                    }
                    // Modifier presses only update the tracked state and are never given to
                    // KeyDown.
                    if (isModifierKey) {
                        this.PressKeyState(vkCode);
                    } else {
                        // The hotkey callback's Cancel decides whether the key is swallowed before
                        // any other handler sees it.
                        keyDownArg.Cancel = IsFireHotKeyEvent(vkCode, ref increaseBlockedKeysState);
                        mCtrlShiftAltStillDownCanOnlyCallOneEvent = mCtrlShiftAltStillDownCanOnlyCallOneEvent || mActualModifier != MOD.MOD_NONE;
                        if (!keyDownArg.Cancel) {
                            // With Ctrl, Alt or Win held, alone or with Shift, the key raises
                            // ContextChanged instead of KeyDown. For example, Shift+A reaches
                            // KeyDown, while Ctrl+A or Ctrl+Shift+A raise ContextChanged.
                            if (mActualModifier != MOD.MOD_NONE && mActualModifier != MOD.MOD_SHIFT) {
                                if (ContextChanged != null) {
                                    ContextChanged(this, EventArgs.Empty);
                                }
                            } else {
                                if (KeyDown != null) {
                                    KeyDown(this, keyDownArg);
                                }

                                // In slow program mode, a printable key not cancelled by KeyDown
                                // is re-sent between ResumePassKeyEvent and PausePassKeyEvent, and
                                // the original event is swallowed.
                                if (charCode != '\0' && SlowProgramMode && !keyDownArg.Cancel) {
                                    ResumePassKeyEvent();
                                    Keyb.Down(vkCode);
                                    PausePassKeyEvent();
                                    keyDownArg.Cancel = true;
                                }
                            }
                        }
                    }
                }
                /////////KEY UP///////////////
                //////////////////////////////
                else if ((int)wParam == (int)WM.WM_KEYUP || (int)wParam == (int)WM.WM_SYSKEYUP) {
                    // Caps Lock and Num Lock flip their tracked toggle on release; Scroll Lock is
                    // not flipped here.
                    bIsKeyDown = false;
                    if (vkCode == VK.CAPITAL) {
                        mKeyState[(int)VK.CAPITAL] ^= KeyState.Toggled;
                    } else if (vkCode == VK.NUMLOCK) {
                        mKeyState[(int)VK.NUMLOCK] ^= KeyState.Toggled;
                    } else if (isModifierKey) {
                        // The modifier-only check runs before the release is applied, so the mask
                        // still includes the key being let go. Its cancel result is discarded.
                        if (! mCtrlShiftAltStillDownCanOnlyCallOneEvent) {
                            IsFireHotKeyEvent(VK.NONE, ref increaseBlockedKeysState);
                        }
                        this.ReleaseKeyState(vkCode);
                        mCtrlShiftAltStillDownCanOnlyCallOneEvent = (mActualModifier > MOD.MOD_NONE);
                    }

                    // KeyUp subscribers may set Cancel, which swallows the key-up at the return
                    // below.
                    if (!keyDownArg.Cancel && KeyUp != null) {
                        KeyUp(this, keyDownArg);
                    }
                }
                if (increaseBlockedKeysState) {
                    Marshal.WriteInt32(lParam, 0, 0);
                }
                if (keyDownArg.Cancel) {
                    // A non-zero return stops the event from reaching later hooks and the target
                    // window.
                    return new IntPtr(1);
                }
                mLastKey = null;
            }
            return NativeMethods.CallNextHookEx(hKeyboardHook, nCode, wParam, lParam);
        }

        /// <summary>
        /// Flips the Toggled bit and sets Down, and does the same for the generic SHIFT, CONTROL or
        /// MENU entry; Win keys have no generic entry. Each press clears the single-event flag, so
        /// a new combination can fire again.
        /// </summary>
        private void PressKeyState(VK key) {
            mKeyState[(int)key] = (mKeyState[(int)key] ^ KeyState.Toggled) | KeyState.Down;
            MOD keyModifier = Keyb.ToMOD(key);
            if (keyModifier != MOD.MOD_WIN && (int)key >= (int)VK.LSHIFT) {
                int generalIndex = ((int)key - (int)VK.LSHIFT) / 2;
                var generalKey = mModifierKeys[generalIndex];
                mKeyState[(int)generalKey] = (mKeyState[(int)generalKey] ^ KeyState.Toggled) | KeyState.Down;
            }
            mActualModifier |= keyModifier;
            mCtrlShiftAltStillDownCanOnlyCallOneEvent = false;
        }

        /// <summary>
        /// Keeps only the Toggled bit of the key and of its generic entry, then removes its MOD
        /// bit. Releasing LSHIFT while RSHIFT is held still clears generic SHIFT and MOD_SHIFT.
        /// </summary>
        private void ReleaseKeyState(VK key) {
            mKeyState[(int)key] = mKeyState[(int)key] & KeyState.Toggled;

            MOD keyModifier = Keyb.ToMOD(key);
            if (keyModifier != MOD.MOD_WIN && (int)key >= (int)VK.LSHIFT) {
                int generalIndex = ((int)key - (int)VK.LSHIFT) / 2;
                var generalKey = mModifierKeys[generalIndex];
                mKeyState[(int)generalKey] = mKeyState[(int)generalKey] & KeyState.Toggled;
            }
            mActualModifier &= ~keyModifier;
        }
        /// <summary>
        /// Sends a down event for each left/right modifier marked Down in the tracked table, and
        /// returns those keys so ReplaceText can release them.
        /// </summary>
        private VK[] PressHeldModifiers() {
            List<VK> justPressedKeys = new List<VK>();
            foreach (var key in mModifiersKeysLeftRight) {
                if ((mKeyState[(int)key] & KeyState.Down) != 0) {
                    Keyb.Down(key, true);
                    justPressedKeys.Add(key);
                }
            }
            return justPressedKeys.ToArray();
        }

        private void SetTarget(AppInfo target) {
            mTarget = target;
            if (ContextChanged != null) {
                ContextChanged(this, EventArgs.Empty);
            }
        }
        /// <summary>
        /// UseClipboard forces pasting. Otherwise pasting needs a character above 0xFF and a known
        /// target that is not a console, or a console whose class is listed. Example: "việt" holds
        /// U+1EC7 and is pasted in an ordinary window, while "viet" is typed.
        /// </summary>
        private void SendStringBasedOnForegroundProgram(string plainText) {
            bool useClipboard = false;
            if (UseClipboard) {
                useClipboard = true;
            } else if (NeedToUseClipboard(plainText) && AppInfo.IsDifferent(mTarget, AppInfo.None)) {
                useClipboard = !mTarget.IsConsole || mClipboardOnlyClasses.Contains(mTarget.ClassName);
            }

            if (useClipboard) {
                if (RestoreClipboard) {
                    // Backs up only when no restore is pending, so quick repeated sends keep the
                    // user's original clipboard, not this program's earlier paste. The lock keeps a
                    // backup from clearing the list while the timer's restore reads it.
                    lock (mClipboardBackup) {
                        if (mClipboardRestoreTimer == null || !mClipboardRestoreTimer.Enabled) {
                            mClipboardBackup.BackupCurrentClipboard();
                        }
                    }
                }

                PasteString(plainText);

                if (RestoreClipboard) {
                    if (mClipboardRestoreTimer == null) {
                        // One timer is created lazily. Turning it off and on restarts the 500 ms
                        // countdown, so the restore happens 500 ms after the last paste of a
                        // burst.
                        mClipboardRestoreTimer = new Timer(500);
                        mClipboardRestoreTimer.Elapsed += OnClipboardRestoreTimerElapsed;
                    }
                    mClipboardRestoreTimer.Enabled = false;
                    mClipboardRestoreTimer.Enabled = true;
                }
            } else {
                Keyb.Send(plainText);
            }
        }

        private static bool NeedToUseClipboard(IEnumerable<char> plainStr) {
            return plainStr.Any(NeedSpecialConsideration);
        }

        /// <summary>
        /// Held Shift keys are lifted around the Ctrl+V so the target receives plain Ctrl+V, then
        /// pressed again to match the tracked state.
        /// </summary>
        private void PasteString(string plainStr) {
            WinHelper.SetClipboardText(plainStr);
            if ((mKeyState[(int)VK.LSHIFT] & KeyState.Down) != 0) {
                PressSingleKey(VK.LSHIFT, KeyEventFlags.iKeyUp);
            }
            if ((mKeyState[(int)VK.RSHIFT] & KeyState.Down) != 0) {
                PressSingleKey(VK.RSHIFT, KeyEventFlags.iKeyUp);
            }
            PressSingleKey(VK.CONTROL, KeyEventFlags.iKeyDown);
            PressSingleKey(VK.V, KeyEventFlags.iKeyDown);
            PressSingleKey(VK.V, KeyEventFlags.iKeyUp);
            PressSingleKey(VK.CONTROL, KeyEventFlags.iKeyUp);
            if ((mKeyState[(int)VK.LSHIFT] & KeyState.Down) != 0) {
                PressSingleKey(VK.LSHIFT, KeyEventFlags.iKeyDown);
            }
            if ((mKeyState[(int)VK.RSHIFT] & KeyState.Down) != 0) {
                PressSingleKey(VK.RSHIFT, KeyEventFlags.iKeyDown);
            }
        }

        /// <summary>
        /// Runs on a timer thread. Disabling the timer first makes the restore happen once per
        /// burst even though the timer auto-resets.
        /// </summary>
        private void OnClipboardRestoreTimerElapsed(object source, ElapsedEventArgs e) {
            lock (mClipboardBackup) {
                mClipboardRestoreTimer.Enabled = false;
                mClipboardBackup.RestoreClipboard();
            }
        }

        /// <summary>
        /// Returns false without a KeyDownCallback subscriber, or when neither a key nor a modifier
        /// is pressed. Otherwise every registered item equal to the current mask and key is
        /// collected, and the callback fires even when none match; its Cancel becomes the result.
        /// </summary>
        private bool IsFireHotKeyEvent(VK key, ref bool increaseBlockedKeysState) {
            if (KeyDownCallback == null) {
                return false;
            }

            if (key == VK.NONE && mActualModifier == MOD.MOD_NONE) {
                return false;
            }

            HotKeyItem currentKey = new HotKeyItem(new HotKey(mActualModifier, key));

            List<IHotKeyItem> actives = new List<IHotKeyItem>();

            foreach (IHotKeyItem item in mHotkeys) {
                if (item.Equals(currentKey)) {
                    if (mActualModifier != MOD.MOD_NONE) {
                        mCtrlShiftAltStillDownCanOnlyCallOneEvent = true;
                    }
                    actives.Add(item);
                }
            }

            var hotkeyArg = new HotKeyEventArgs(actives.ToArray());
            KeyDownCallback(this, hotkeyArg);
            return hotkeyArg.Cancel;
        }

        private static bool NeedSpecialConsideration(char typedChar) {
            return typedChar > 0xFF;
        }

        private static void PressSingleKey(VK key, KeyEventFlags keyPressType) {
            NativeMethods.SendKeyboardInput(key, 0, keyPressType, IntPtr.Zero);
        }
        private void PressSingleKey(VK key) {
            PressSingleKey(key, KeyEventFlags.iKeyDown);
            PressSingleKey(key, KeyEventFlags.iKeyUp);
        }

        private void SendKeyRepeatedly(VK key, int count) {
            for (int i = 1; i <= count; i++) {
                PressSingleKey(key);
            }
        }
        #endregion
    }

    /// <summary>
    /// Saves every clipboard format as raw bytes from its global memory block and later writes them
    /// all back into fresh blocks. BackupCurrentClipboard must run before RestoreClipboard for
    /// there to be anything to restore.
    /// </summary>
    public sealed class ClipboardBackup {
        private readonly List<ClipboardBackupData> formatsList = new List<ClipboardBackupData>();

        public void BackupCurrentClipboard() {
            // The list is cleared before the clipboard is opened, so a failed open leaves an empty
            // backup.
            formatsList.Clear();
            if (!NativeMethods.OpenClipboard(IntPtr.Zero)) {
                return;
            }

            ClipboardFormat clipboardFormat = ClipboardFormat.CLIPBRD_ZERO;
            clipboardFormat = NativeMethods.EnumClipboardFormats(clipboardFormat);
            while (clipboardFormat != ClipboardFormat.CLIPBRD_ZERO) {
                string formatName = "0";
                // Only formats above CF_NONTEXT_TYPE get a looked-up name. Others keep "0", as do
                // formats whose name lookup fails.
                if (clipboardFormat > ClipboardFormat.CF_NONTEXT_TYPE) {
                    StringBuilder formatBuffer = new StringBuilder(100);
                    if (NativeMethods.GetClipboardFormatName(clipboardFormat, formatBuffer, 100) > 0) {
                        formatName = formatBuffer.ToString();
                    }
                }
                IntPtr data = NativeMethods.GetClipboardData(clipboardFormat);
                if (data == IntPtr.Zero) {
                    clipboardFormat = NativeMethods.EnumClipboardFormats(clipboardFormat);
                    continue;
                }

                // GlobalSize reports the block's allocation size, so the whole block is copied,
                // which may be more than the data itself.
                int dataSize = MemoryMethods.GlobalSize(data).ToInt32();
                IntPtr pBuffer = MemoryMethods.GlobalLock(data);
                byte[] buffer;
                if (dataSize > 0) {
                    buffer = new byte[dataSize];
                    Marshal.Copy(pBuffer, buffer, 0, dataSize);
                } else {
                    buffer = new byte[0];
                }
                MemoryMethods.GlobalUnlock(data);
                ClipboardBackupData clipboardData = new ClipboardBackupData(clipboardFormat, formatName, buffer);
                formatsList.Add(clipboardData);
                clipboardFormat = NativeMethods.EnumClipboardFormats(clipboardFormat);
            }
            NativeMethods.CloseClipboard();
        }

        public void RestoreClipboard() {
            if (!NativeMethods.OpenClipboard(IntPtr.Zero)) {
                return;
            }

            NativeMethods.EmptyClipboard();

            foreach (ClipboardBackupData data in formatsList) {
                // Each format gets a new movable block; after SetClipboardData the system owns it,
                // so it is not freed here.
                IntPtr hBuffer = MemoryMethods.GlobalAlloc(GlobalAllocFlags.GMEM_MOVEABLE | GlobalAllocFlags.GMEM_DDESHARE, data.Size);
                IntPtr pBuffer = MemoryMethods.GlobalLock(hBuffer);
                if (data.Size.ToInt32() > 0) {
                    Marshal.Copy(data.Buffer, 0, pBuffer, data.Buffer.GetLength(0));
                }
                MemoryMethods.GlobalUnlock(hBuffer);
                NativeMethods.SetClipboardData(data.Format, hBuffer);
            }
            NativeMethods.CloseClipboard();
        }

        /// <summary>
        /// Holds one format's code, name and bytes. Size is the byte length, or 0 via the format
        /// field when Buffer is null.
        /// </summary>
        private sealed class ClipboardBackupData {

            private readonly int format;

            public ClipboardBackupData(ClipboardFormat format, string formatName, byte[] formatBytes) {
                this.Format = format;
                this.FormatName = formatName;
                this.Buffer = formatBytes;
                this.format = 0;
            }


            public ClipboardFormat Format { get; set; }
            public string FormatName { get; set; }
            public byte[] Buffer { get; set; }

            public IntPtr Size {
                get {
                    if (Buffer != null) {
                        return new IntPtr(Buffer.GetLength(0));
                    }
                    return new IntPtr(format);
                }
            }
        }
    }
}
