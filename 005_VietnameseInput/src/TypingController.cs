/*
 * Connects a system input service's keyboard, mouse, focus and hotkey events to a word processor
 * and an optional suggestion service. The constructor collects bindings for whichever hotkeys the
 * factory supplies, registers them, subscribes the handlers and then starts the service. While
 * Vietnamese input is on, each key is offered to the suggestion service first and then to the
 * processor. After every handled key, ApplyOutput runs and the suggestion filters are refreshed.
 * Mouse moves, focus loss, Escape and keys with no character reset the processor and hide
 * suggestions, and an optional code map changes how deleted and inserted text is measured.
 */
using A;
using GoTiengViet;
using GoTiengViet.Core;
using MineLor;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace VietnameseInput
{
    /// <summary>
    /// Vietnamese Character Transformation Machine
    /// </summary>
    public sealed partial class TypingController : INotifyPropertyChanged
    {
        bool _isEnabled;
        WordProcessor _inputProcessor;
        ISystemInputService _systemInputService;
        ISuggestionService _suggestionService;
        IHotKeyItem _switchHotKey;
        IHotKeyItem _deleteWordHotKey;
        IHotKeyItem _undoHotKey;
        IHotKeyItem _clearStateHotKey;
        /// <summary>
        /// Checked in list order by OnHotKeyPressed. The constructor fills it with up to four
        /// bindings, and AddHotKey appends more later.
        /// </summary>
        readonly List<HotKeyBinding> _hotKeys;
        public event PropertyChangedEventHandler PropertyChanged;
        bool _isMacroEnabledWhenDisabled;
        /// <summary>
        /// When null, HandleBackspace and ConvertResult use raw lengths and text; when set, both go
        /// through CodeMapText.
        /// </summary>
        Dictionary<char, String> _codeMap;

        #region INotifyPropertyChanged

        /// <summary>
        /// The event is raised only when at least one handler is subscribed.
        /// </summary>
        void OnPropertyChanged(String propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Key codes are read before any handler is attached, and Start is called only after all
        /// four input handlers are subscribed. The suggestion service is kept only when its IsNull
        /// is false; otherwise SuggestionService stays null, which is why every use of it checks
        /// for null.
        /// </summary>
        public TypingController
            (WordProcessor inputProcessor, ISystemInputService systemInputService, IHotKeyFactory hotKeyFactory, ISuggestionService suggestionService, IInputModeSetter inputModeSetter)
        {
            _inputProcessor = inputProcessor;
            _systemInputService = systemInputService;

            _keyCodes = systemInputService.GetKeyCodes();

            #region HotKeys

            _hotKeys = new List<HotKeyBinding>();

            _switchHotKey = hotKeyFactory.GetSwitchHotKey();
            if (_switchHotKey != null)
            {
                // Returns false so the switch hotkey never sets Cancel; the input mode setter is
                // told the new mode right after IsEnabled flips.
                _hotKeys.Add(new HotKeyBinding(_switchHotKey, () =>
                {
                    IsEnabled = !IsEnabled;
                    inputModeSetter.SetInputMode(IsEnabled ? InputMode.Vietnamese : InputMode.English);
                    return false;
                }));
            }

            _deleteWordHotKey = hotKeyFactory.GetDeleteWordHotKey();
            if (_deleteWordHotKey != null)
            {
                _hotKeys.Add(new HotKeyBinding(_deleteWordHotKey, DeleteLastWord));
            }

            _undoHotKey = hotKeyFactory.GetUndoHotKey();
            if (_undoHotKey != null)
            {
                _hotKeys.Add(new HotKeyBinding(_undoHotKey, Undo));
            }

            _clearStateHotKey = hotKeyFactory.GetClearStateHotKey();
            if (_clearStateHotKey != null) _hotKeys.Add(new HotKeyBinding(_clearStateHotKey, ClearState));

            // Registers only the non-null hotkeys, so between zero and four are registered here.
            _systemInputService.RegisterHotKeys(_hotKeys.Select(h => h.HotKey).ToArray());
            _systemInputService.KeyDown += OnKeyDown;
            _systemInputService.MouseMove += OnMouseMove;
            _systemInputService.HotKeyPressed += OnHotKeyPressed;
            _systemInputService.FocusLost += OnFocusLost;

            #endregion

            _systemInputService.Start();

            if (!suggestionService.IsNull)
            {
                _suggestionService = suggestionService;
                _suggestionService.InsertTextEvent += OnSuggestionAccepted;
            }
        }

        #endregion

        #region Properties

        [SettingMember]
        public Boolean IsEnabled
        {
            get { return this._isEnabled; }
            set
            {
                // Acts only on a real change. Each toggle resets the processor, so no partly typed
                // word carries across modes, and turning off also hides suggestions.
                if (_isEnabled != value)
                {
                    _isEnabled = value;
                    _inputProcessor.Reset();

                    if (!_isEnabled && SuggestionService != null)
                    {
                        SuggestionService.HideSuggestions();
                    }

                    OnPropertyChanged("IsEnabled");
                }
            }
        }

        /// <summary>
        /// Gõ tắt ngay cả khi tắt gõ tiếng Việt
        /// </summary>
        [SettingMember]
        [Description("Gõ tắt ngay cả khi tắt gõ tiếng Việt")]
        public Boolean IsMacroEnabledWhenDisabled
        {
            get { return this._isMacroEnabledWhenDisabled; }
            set
            {
                if (!Object.Equals(this._isMacroEnabledWhenDisabled, value))
                {
                    this._isMacroEnabledWhenDisabled = value;
                    OnPropertyChanged("IsMacroEnabledWhenDisabled");
                }
            }
        }

        [SettingProperty]
        public WordProcessor InputProcessor
        {
            get { return _inputProcessor; }
        }

        [SettingProperty]
        public ISystemInputService SystemInputService
        {
            get { return _systemInputService; }
        }

        public Dictionary<char, String> CodeMap
        {
            get { return _codeMap; }
            set
            {
                // Dictionary does not override Equals, so this compares references. Assigning a
                // different dictionary with equal contents still raises CodeMap, while reassigning
                // the same instance does nothing.
                if (!Object.Equals(_codeMap, value))
                {
                    _codeMap = value;
                    OnPropertyChanged("CodeMap");
                }
            }
        }

        /// <summary>
        /// Switch Vietnamese type-ing on/off
        /// </summary>
        [SettingMember]
        public IHotKeyItem SwitchHotKey
        {
            get { return _switchHotKey; }
        }

        /// <summary>
        /// Delete the last word entered
        /// </summary>
        [SettingMember]
        public IHotKeyItem DeleteWordHotKey
        {
            get { return _deleteWordHotKey; }
        }

        /// <summary>
        /// Undo the most recent Vietnamese character transformation
        /// </summary>
        [SettingMember]
        public IHotKeyItem UndoHotKey
        {
            get { return _undoHotKey; }
        }

        /// <summary>
        /// Clear the typing state
        /// </summary>
        [SettingMember]
        public IHotKeyItem ClearStateHotKey
        {
            get { return _clearStateHotKey; }
        }

        [SettingProperty]
        public ISuggestionService SuggestionService
        {
            get { return _suggestionService; }
        }
        #endregion

        #region Public

        /// <summary>
        /// Registers only the new binding's hotkey, not the whole list again.
        /// </summary>
        public void AddHotKey(HotKeyBinding hotKey)
        {
            _hotKeys.Add(hotKey);
            _systemInputService.RegisterHotKeys(hotKey.HotKey);
        }

        #endregion

        #region Private

        /// <summary>
        /// Hands the accepted filter and result to the processor, then applies output and refreshes
        /// filters, the same order OnKeyDown uses after a key.
        /// </summary>
        void OnSuggestionAccepted(Object sender, SuggestionAcceptedEventArgs e)
        {
            _inputProcessor.InsertKeyMap(e.Filter, e.Result);
            ApplyOutput();
            NotifyStateChanged();
        }

        void NotifyStateChanged()
        {
            // Filters are refreshed only when input is on, a service exists and suggestions are
            // enabled; otherwise the call is a no-op.
            if (IsEnabled && SuggestionService != null && SuggestionService.IsSuggestionEnabled)
                SuggestionService.UpdateFilters(_inputProcessor.GetCurrentWords());
        }

        void OnHotKeyPressed(object sender, HotKeyEventArgs e)
        {
            // Every binding whose hotkey is in the pressed set runs its action, because the &&
            // calls Action only after a match. Any true result cancels the event, and a later
            // false never clears it: if Undo (true) and ClearState (false) both match, Cancel
            // stays true.
            foreach (var binding in _hotKeys)
            {
                if (e.HotKeys.Contains(binding.HotKey) && binding.Action())
                    e.Cancel = true;
            }
        }

        void OnMouseMove(object sender, MouseHookEventArgs e)
        {
            // If the suggestion service marks the move as cancelled, the typing state is kept;
            // otherwise every mouse move resets it.
            if (SuggestionService != null) SuggestionService.HandleMouseMove(e);

            if (!e.Cancel)
            {
                this.ResetState();
            }
        }

        void OnKeyDown(Object sender, KeyInputEventArgs e)
        {
            KeyInfo key = e.Key;
            int keyCode = key.KeyCode;

            // Returns before any branch below, so a lone modifier press never reaches the final
            // reset.
            if (key.IsModifierKey)
                return;

            // Suggestion keys (arrows, paging, F1-F12) are offered first and only while Vietnamese
            // input is on; a consumed key never reaches the engine below.
            if (IsEnabled && SuggestionService != null)
            {
                SuggestionService.HandleKeyDown(e);
                if (e.Cancel) return;
            }

            // With Vietnamese input off, keys still go to the engine when macros are enabled, but
            // then through TryReadChar; ApplyOutput and NotifyStateChanged run after each branch.
            if (IsEnabled || IsMacroEnabledWhenDisabled)
            {
                // Escape resets state but leaves Cancel unset, so the key still reaches the
                // application.
                if (keyCode == _keyCodes.Escape)
                {
                    ResetState();
                }
                else if (keyCode == _keyCodes.Backspace)
                {
                    e.Cancel = this.HandleBackspace();
                }
                else if (keyCode == _keyCodes.Space)
                {
                    // Space goes through HandleChar like other characters, so the processor
                    // decides whether it is swallowed.
                    e.Cancel = _inputProcessor.HandleChar(' ');
                }
                else if (new[] { _keyCodes.NumpadEnter, _keyCodes.Enter, _keyCodes.Tab }.Has(keyCode))
                {
                    // Enter, keypad Enter and Tab all end the current word through ApplyStop.
                    e.Cancel = this.ApplyStop();
                }
                else if (key.KeyChar != '\0')
                {
                    if (IsEnabled)
                        e.Cancel = _inputProcessor.HandleChar(key.KeyChar, key.IsNumpadKey);
                    else
                        e.Cancel = _inputProcessor.TryReadChar(key.KeyChar, key.IsNumpadKey);
                }
                else
                {
                    // Any other key without a character drops the typing state.
                    ResetState();
                }

                // Runs after every branch above, including Escape and the resets.
                ApplyOutput();
                NotifyStateChanged();
            }
        }

        /// <summary>
        /// Passes the null character to the processor. If the processor does not consume the key,
        /// the state is reset and the key passes through; if it does, the state is kept for
        /// ApplyOutput.
        /// </summary>
        private Boolean ApplyStop()
        {
            var cancel = _inputProcessor.HandleChar('\0');
            if (!cancel) ResetState();
            return cancel;
        }

        void ResetState()
        {
            _inputProcessor.Reset();

            if (SuggestionService != null)
            {
                SuggestionService.HideSuggestions();
            }
        }

        /// <summary>
        /// The backspace is cancelled only when the processor undoes a change to its working
        /// string. Otherwise it passes through, and macro context is cleaned up. Without a code
        /// map, the context is reset only when FirstValue is one character long. With a map,
        /// SendText receives the mapped length minus one, because the passing backspace removes the
        /// last character: a mapped length of 3 sends 2, and a length of 1 sends nothing.
        /// </summary>
        Boolean HandleBackspace()
        {
            var cancel = _inputProcessor.UndoWorkingStringLastModify();
            if (!cancel && _inputProcessor.MacroContext.HasContent())
            {
                if (CodeMap == null)
                {
                    if (_inputProcessor.MacroContext.FirstValue != null && _inputProcessor.MacroContext.FirstValue.Length == 1)
                    {
                        _inputProcessor.MacroContext.Reset();
                    }
                }
                else
                {
                    int deleteCount = CodeMapText.GetConvertedLength(CodeMap, _inputProcessor.MacroContext.FirstValue);
                    if (deleteCount > 1)
                        _systemInputService.SendText(deleteCount - 1, null, 0);
                    _inputProcessor.MacroContext.Reset();
                }
            }
            return cancel;
        }
        /// <summary>
        /// For example, a FirstValue of length 2 with no map gives deleteCount 2 and the unchanged
        /// SecondValue. With a map, deleteCount is whatever GetConvertedLength returns for that
        /// same string.
        /// </summary>
        void ConvertResult(SmartString result, out Int32 deleteCount, out String insertText)
        {
            // Without a code map the delete count is the raw length of FirstValue; with one, both
            // the count and the inserted text are recomputed in mapped form, so a null part keeps
            // its unmapped default of 0 or null.
            deleteCount = result.FirstValue == null ? 0 : result.FirstValue.Length;
            insertText = result.SecondValue;
            if (CodeMap != null)
            {
                if (result.FirstValue != null)
                {
                    deleteCount = CodeMapText.GetConvertedLength(CodeMap, result.FirstValue);
                }
                if (result.SecondValue != null)
                {
                    insertText = CodeMapText.Convert(CodeMap, result.SecondValue);
                }
            }
        }
        #endregion

        /// <summary>
        /// Assigned once in the constructor from the input service and compared against raw key
        /// codes in OnKeyDown.
        /// </summary>
        readonly VirtualKeyCodes _keyCodes;

        /// <summary>
        /// Returns false, so the clear-state hotkey itself is not cancelled.
        /// </summary>
        Boolean ClearState()
        {
            ResetState();
            return false;
        }

        /// <summary>
        /// Switching focus drops the typing state and hides suggestions.
        /// </summary>
        void OnFocusLost(object sender, EventArgs e)
        {
            ResetState();
        }

        /// <summary>
        /// Returns true, so the hotkey press is swallowed after the word is removed and output
        /// applied.
        /// </summary>
        Boolean DeleteLastWord()
        {
            InputProcessor.RemoveLastWord();
            ApplyOutput();
            return true;
        }

        /// <summary>
        /// Like DeleteLastWord, this applies output and then swallows the hotkey by returning true.
        /// </summary>
        Boolean Undo()
        {
            InputProcessor.ClearLastMacro();
            ApplyOutput();
            return true;
        }
    }
}
