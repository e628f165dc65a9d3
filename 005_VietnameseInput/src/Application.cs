using A;
using GoTiengViet;
using GoTiengViet.Core;
using MineLor;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;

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
        readonly List<HotKeyBinding> _hotKeys;
        public event PropertyChangedEventHandler PropertyChanged;
        bool _isMacroEnabledWhenDisabled;
        Dictionary<char, String> _codeMap;

        #region INotifyPropertyChanged

        void OnPropertyChanged(String parameterName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(parameterName));
            }
        }

        #endregion

        #region Constructors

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
                _hotKeys.Add(new HotKeyBinding(_switchHotKey, () =>
                {
                    // IsEnabled is flipped first so the mode sent to the setter matches the new
                    // value; turning it off also hides suggestions through the setter.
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

            // Only hot keys the factory returned are registered; a null from the factory leaves
            // that action unbound.
            _systemInputService.RegisterHotKeys(_hotKeys.Select(h => h.HotKey).ToArray());
            _systemInputService.KeyDown += OnKeyDown;
            _systemInputService.MouseMove += OnMouseMove;
            _systemInputService.HotKeyPressed += OnHotKeyPressed;
            _systemInputService.FocusLost += OnFocusLost;

            #endregion

            // Start runs only after every handler is attached, so no early key or mouse event is
            // missed.
            _systemInputService.Start();

            // A null-object service reports IsNull; it is then never stored, so SuggestionService
            // stays null and every suggestion call below is guarded by a null check.
            if (!suggestionService.IsNull)
            {
                _suggestionService = suggestionService;
                _suggestionService.InsertTextEvent += new EventHandler<SuggestionAcceptedEventArgs>(OnSuggestionAccepted);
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
                Boolean flag = !Object.Equals(this._isMacroEnabledWhenDisabled, value);
                if (flag)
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
                Boolean flag = !Object.Equals(_codeMap, value);
                if (flag)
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
        /// A binding added later is kept in the same list, so OnHotKeyPressed handles it like the
        /// built-in ones.
        /// </summary>
        public void AddHotKey(HotKeyBinding hotKey)
        {
            _hotKeys.Add(hotKey);
            _systemInputService.RegisterHotKeys(hotKey.HotKey);
        }

        #endregion

        #region Private

        /// <summary>
        /// The engine replaces the filter text with the picked result, and the output is applied
        /// before the filters are refreshed from the new state.
        /// </summary>
        void OnSuggestionAccepted(Object sender, SuggestionAcceptedEventArgs e)
        {
            _inputProcessor.InsertKeyMap(e.Filter, e.Result);
            ApplyOutput();
            NotifyStateChanged();
        }

        /// <summary>
        /// Filters are pushed only while input is on and suggestions are enabled; the engine's
        /// current filters drive the list.
        /// </summary>
        void NotifyStateChanged()
        {
            if (IsEnabled && SuggestionService != null && SuggestionService.IsSuggestionEnabled)
                SuggestionService.UpdateFilters(_inputProcessor.GetCurrentWords());
        }

        void OnHotKeyPressed(object sender, HotKeyEventArgs e)
        {
            // Every binding whose hot key is in the pressed set runs, even after one has
            // cancelled; the event is cancelled if any action returns true. The switch and clear
            // actions return false, so their keystroke still passes on to the application.
            foreach (var binding in _hotKeys)
            {
                if (e.HotKeys.Contains(binding.HotKey) && binding.Action())
                    e.Cancel = true;
            }
        }

        void OnMouseMove(object sender, MouseHookEventArgs e)
        {
            if (SuggestionService != null) SuggestionService.HandleMouseMove(e);

            // A mouse move over the suggestion window is cancelled by the suggestion service and
            // keeps the current word; any other move is taken as a possible caret change and
            // resets the state.
            if (!e.Cancel)
            {
                this.ResetState();
            }
        }

        void OnKeyDown(Object sender, KeyInputEventArgs e)
        {
            KeyInfo key = e.Key;
            int keyCode = key.KeyCode;

            // Modifier keys alone change nothing, so they neither reach the engine nor reset the
            // current word.
            if (key.IsModifierKey)
                return;

            // Suggestion keys (arrows, paging, digits) are offered first and only while Vietnamese
            // input is on; a consumed key never reaches the engine below.
            if (IsEnabled && SuggestionService != null)
            {
                SuggestionService.HandleKeyDown(e);
                if (e.Cancel) return;
            }

            // With Vietnamese input off, keys still go to the engine when macros are enabled, but
            // then through B, and ApplyOutput and NotifyStateChanged still run after every branch.
            if (IsEnabled || IsMacroEnabledWhenDisabled)
            {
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
                    e.Cancel = _inputProcessor.HandleChar(' ');
                }
                else if (new[] { _keyCodes.NumpadEnter, _keyCodes.Enter, _keyCodes.Tab }.Has(keyCode))
                {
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
                    ResetState();
                }

                ApplyOutput();
                NotifyStateChanged();
            }
        }

        private Boolean ApplyStop()
        {
            // '\0' is passed to the engine as the stop signal for Enter, NumpadEnter and Tab. If
            // the engine does not consume the key, the state is reset so the next word starts
            // fresh; if it does, the key is cancelled and its output stays pending.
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

        Boolean HandleBackspace()
        {
            var cancel = _inputProcessor.UndoWorkingStringLastModify();
            // Runs only when the engine did not take the Backspace itself, so the host application
            // still deletes one character.
            if (!cancel && _inputProcessor.MacroContext.HasContent())
            {
                if (CodeMap == null)
                {
                    // Without a code map, each character is removed on screen by the Backspace
                    // itself, and state is only trimmed when exactly one character is held.
                    if (_inputProcessor.MacroContext.FirstValue != null && _inputProcessor.MacroContext.FirstValue.Length == 1)
                    {
                        _inputProcessor.MacroContext.Reset();
                    }
                }
                else
                {
                    // With a code map a single typed character may take several output characters,
                    // so the count is taken from the mapped form; the Backspace key itself removes
                    // one, so only the remaining deleteCount - 1 are sent.
                    int deleteCount = CodeMapText.GetConvertedLength(CodeMap, (IEnumerable<Char>)_inputProcessor.MacroContext.FirstValue);
                    if (deleteCount > 1)
                        _systemInputService.SendText(deleteCount - 1, null, 0);
                    _inputProcessor.MacroContext.Reset();
                }
            }
            return cancel;
        }
        void ConvertResult(SmartString result, out Int32 deleteCount, out String insertText)
        {
            // Without a code map the delete count is the raw length of result.A; with one, both
            // the count and the inserted text are recomputed in mapped form, so a null part keeps
            // its unmapped default of 0 or null.
            deleteCount = result.FirstValue == null ? 0 : result.FirstValue.Length;
            insertText = result.SecondValue;
            if (CodeMap != null)
            {
                if (result.FirstValue != null)
                {
                    deleteCount = CodeMapText.GetConvertedLength(CodeMap, (IEnumerable<Char>)result.FirstValue);
                }
                if (result.SecondValue != null)
                {
                    insertText = CodeMapText.Convert(CodeMap, (IEnumerable<Char>)result.SecondValue);
                }
            }
        }
        #endregion

        readonly VirtualKeyCodes _keyCodes;

        Boolean ClearState()
        {
            ResetState();
            return false;
        }

        void OnFocusLost(object sender, System.EventArgs e)
        {
            ResetState();
        }

        Boolean DeleteLastWord()
        {
            // Returning true cancels the hot-key keystroke, because the deletion has already been
            // applied as output.
            InputProcessor.RestoreLastWord();
            ApplyOutput();
            return true;
        }

        Boolean Undo()
        {
            InputProcessor.ClearLastMacro();
            ApplyOutput();
            return true;
        }
    }

    public sealed class MouseHookEventArgs : System.ComponentModel.CancelEventArgs
    {
        int _x;
        int _y;
        int _wheelDelta;
        public MouseHookEventArgs(int x, int y, int wheelDelta)
        {
            this.X = x;
            this.Y = y;
            this.WheelDelta = wheelDelta;
        }

        public int X
        {
            get { return _x; }
            private set { _x = value; }
        }

        public int Y
        {
            get { return _y; }
            private set { _y = value; }
        }

        public int WheelDelta
        {
            get { return _wheelDelta; }
            private set { _wheelDelta = value; }
        }
    }

    public sealed class SuggestionAcceptedEventArgs : System.EventArgs
    {
        String _filter;
        String _result;
        public SuggestionAcceptedEventArgs(String filter, String result)
        {
            this.Filter = filter;
            this.Result = result;
        }
        public String Filter
        {
            get { return _filter; }
            private set { _filter = value; }
        }
        public String Result
        {
            get { return _result; }
            private set { _result = value; }
        }

    }

    public sealed class SuggestionIndexEventArgs : EventArgs
    {
        private readonly int _index;
        public SuggestionIndexEventArgs(int index)
        {
            this._index = index;
        }

        public int Index
        {
            get { return this._index; }
        }
    }

    public sealed class SuggestionService : ISuggestionService, INotifyPropertyChanged
    {
        readonly ISystemInputService _systemInputService;
        EventHandler<SuggestionAcceptedEventArgs> _insertTextEvent;
        readonly IUsedKeywordsStore _usedKeywordsStorage;
        bool _isSuggestionEnabled;
        bool _suspendSuggestion;
        readonly VirtualKeyCodes _keyCodes;
        DictionaryLoader _compoundWordDictionaryProvider;
        SuggestionSearch _suggestionProcessor;
        ISuggestionView _suggestionViewModel;
        bool _handleUpDownKey;
        IHotKeyItem _acceptSuggestionHotKey;

        public SuggestionService(DictionaryLoader compoundWordDictionaryProvider, ISystemInputService systemInputService, ISuggestionView suggestionView, IUsedKeywordsStore usedKeywordsStorage, IHotKeyFactory hotKeyFactory)
        {
            SuggestionProcessor = new SuggestionSearch();
            // 24 results; the paging keys below are skipped when the limit is 12, where one page
            // presumably holds them all.
            SuggestionProcessor.MaxNumberOfResults = 24;
            _systemInputService = systemInputService;

            _keyCodes = systemInputService.GetKeyCodes();
            _usedKeywordsStorage = usedKeywordsStorage;

            _systemInputService.MouseWheel += new System.EventHandler<MouseHookEventArgs>(OnMouseWheel);
            AcceptSuggestionHotKey = hotKeyFactory.GetAcceptSuggestionHotKey();

            _systemInputService.RegisterHotKeys(this.AcceptSuggestionHotKey);
            _systemInputService.HotKeyPressed += new System.EventHandler<HotKeyEventArgs>(OnHotKeyPressed);

            CompoundWordDictionaryProvider = compoundWordDictionaryProvider;
            SuggestionViewModel = suggestionView;
        }

        public Boolean IsNull
        {
            get { return false; }
        }

        public event EventHandler<SuggestionAcceptedEventArgs> InsertTextEvent
        {
            add
            {
                // Lock-free add and remove: Delegate.Combine/Remove builds a new list and
                // CompareExchange publishes it only if no other thread changed the field
                // meanwhile; otherwise the loop retries with the fresh value.
                var instance = this._insertTextEvent;
                EventHandler<SuggestionAcceptedEventArgs> comparand;
                do
                {
                    comparand = instance;
                    var value2 = (EventHandler<SuggestionAcceptedEventArgs>)Delegate.Combine(comparand, value);
                    instance = Interlocked.CompareExchange(ref this._insertTextEvent, value2, comparand);
                }
                while (instance != comparand);
            }
            remove
            {
                var instance = this._insertTextEvent;
                EventHandler<SuggestionAcceptedEventArgs> comparand;
                do
                {
                    comparand = instance;
                    var value2 = (EventHandler<SuggestionAcceptedEventArgs>)Delegate.Remove(comparand, value);
                    instance = Interlocked.CompareExchange(ref this._insertTextEvent, value2, comparand);
                }
                while (instance != comparand);
            }
        }

        public DictionaryLoader CompoundWordDictionaryProvider
        {
            get { return _compoundWordDictionaryProvider; }
            private set
            {
                var isChanged = !object.Equals(_compoundWordDictionaryProvider, value);
                if (isChanged)
                {
                    _compoundWordDictionaryProvider = value;
                    OnPropertyChanged("CompoundWordDictionaryProvider");
                }
            }
        }

        [SettingProperty]
        public SuggestionSearch SuggestionProcessor
        {
            get { return _suggestionProcessor; }
            private set
            {
                var isChanged = !object.Equals(_suggestionProcessor, value);
                if (isChanged)
                {
                    _suggestionProcessor = value;
                    OnPropertyChanged("SuggestionProcessor");
                }
            }
        }

        [SettingProperty]
        public ISuggestionView SuggestionViewModel
        {
            get { return _suggestionViewModel; }
            private set
            {
                var isChanged = !object.Equals(_suggestionViewModel, value);
                if (isChanged)
                {
                    _suggestionViewModel = value;
                    OnPropertyChanged("SuggestionViewModel");
                }
            }
        }

        /// <summary>
        /// Gợi ý từ khi bạn gõ
        /// </summary>
        [SettingMember]
        [Description("Gợi ý từ khi bạn gõ")]
        public bool IsSuggestionEnabled
        {
            get { return _isSuggestionEnabled; }
            set
            {
                // Any assignment, even of the same value, lifts a suspension.
                _suspendSuggestion = false;
                if (_isSuggestionEnabled != value)
                {
                    if (value)
                    {
                        var result = CompoundWordDictionaryProvider.LoadDictionary();
                        // If the dictionary cannot be loaded, _isSuggestionEnabled stays false,
                        // and the check below then skips the change notification because the
                        // requested value was not reached.
                        if (result)
                        {
                            CompoundWordDictionaryProvider.AddUser(this);
                            SuggestionProcessor.SetDictionary(CompoundWordDictionaryProvider.Dictionary);
                            _usedKeywordsStorage.Load(SuggestionProcessor.UsedKeywords);
                            SuggestionViewModel.Open();
                            SuggestionViewModel.IndexSelected += SuggestionViewModel_IndexSelected;

                            _isSuggestionEnabled = true;
                        }
                    }
                    else
                    {
                        // Keywords are saved before the view closes and the provider is released,
                        // while IsSuggestionEnabled is still true; SaveUsedKeywords does nothing
                        // once it is false.
                        SaveUsedKeywords();
                        SuggestionViewModel.Close();
                        SuggestionViewModel.IndexSelected -= SuggestionViewModel_IndexSelected;
                        CompoundWordDictionaryProvider.RemoveUser(this);

                        _isSuggestionEnabled = false;
                    }

                    if (_isSuggestionEnabled == value)
                        OnPropertyChanged("IsSuggestionEnabled");
                }
            }
        }

        public bool SuspendSuggestion
        {
            get { return _suspendSuggestion; }
            set
            {
                var isChanged = !Object.Equals(_suspendSuggestion, value);
                if (isChanged)
                {
                    if (_suspendSuggestion != value)
                    {
                        _suspendSuggestion = value;
                        if (_isSuggestionEnabled)
                        {
                            if (SuggestionViewModel.IsVisible)
                            {
                                SuggestionViewModel.Hide();
                            }
                        }
                    }
                    OnPropertyChanged("SuspendSuggestion");
                }
            }
        }

        /// <summary>
        /// Bắt phím Lên Xuống khi cửa sổ Gợi ý đang hiện
        /// </summary>
        [SettingMember]
        [Description("Bắt phím Lên Xuống khi cửa sổ Gợi ý đang hiện")]
        public Boolean HandleUpDownKey
        {
            get { return _handleUpDownKey; }
            set
            {
                var isChanged = !Object.Equals(_handleUpDownKey, value);
                if (isChanged)
                {
                    _handleUpDownKey = value;
                    OnPropertyChanged("HandleUpDownKey");
                }
            }
        }

        /// <summary>
        /// Accept the suggestion or keyword candidate
        /// </summary>
        [SettingMember]
        public IHotKeyItem AcceptSuggestionHotKey
        {
            get { return _acceptSuggestionHotKey; }
            private set
            {
                var isChanged = !object.Equals(_acceptSuggestionHotKey, value);
                if (isChanged)
                {
                    _acceptSuggestionHotKey = value;
                    OnPropertyChanged("AcceptSuggestionHotKey");
                }
            }
        }

        void OnHotKeyPressed(object sender, HotKeyEventArgs e)
        {
            if (e.HotKeys.Contains(AcceptSuggestionHotKey))
            {
                e.Cancel = AcceptSelectedSuggestion();
            }
        }

        void OnMouseWheel(object sender, MouseHookEventArgs e)
        {
            // Wheel events are never cancelled here; the list only scrolls when the pointer is
            // over the visible window, upward for a positive delta.
            if (IsSuggestionEnabled) // IsSuggestionEnabled != IsSuggestionVisible
            {
                if (SuggestionViewModel.IsVisible)
                {
                    if (SuggestionViewModel.HitTest(e.X, e.Y))
                    {
                        if (e.WheelDelta > 0)
                        {
                            SuggestionViewModel.ScrollUp();
                        }
                        else
                        {
                            SuggestionViewModel.ScrollDown();
                        }
                    }
                }
            }
        }

        public void HideSuggestions()
        {
            if (IsSuggestionEnabled // IsSuggestionEnabled != IsSuggestionVisible
                &&
                SuggestionViewModel.IsVisible)
            {
                SuggestionViewModel.Hide();
            }
        }

        public void HandleKeyDown(KeyInputEventArgs e)
        {
            if (IsSuggestionEnabled // IsSuggestionEnabled != IsSuggestionVisible 
                && SuggestionViewModel.IsVisible)
            {
                var vk = e.Key.KeyCode;

                if (vk == _keyCodes.Up) // Up
                {
                    if (HandleUpDownKey)
                    {
                        SuggestionViewModel.MoveUp();
                        e.Cancel = true;
                        return;
                    }
                }
                else if (vk == _keyCodes.Down) // Down
                {
                    if (HandleUpDownKey)
                    {
                        SuggestionViewModel.MoveDown();
                        e.Cancel = true;
                        return;
                    }
                }
                else if (vk == _keyCodes.PageUp) // Page Up
                {
                    if (SuggestionProcessor.MaxNumberOfResults != 12)
                    {
                        SuggestionViewModel.PageUp();
                        e.Cancel = true;
                        return;
                    }
                }
                else if (vk == _keyCodes.PageDown) // Page Down
                {
                    if (SuggestionProcessor.MaxNumberOfResults != 12)
                    {
                        SuggestionViewModel.PageDown();
                        e.Cancel = true;
                        return;
                    }
                }
                else if (vk.IsBetween(_keyCodes.Digit0, _keyCodes.Digit9))
                {
                    // Digit keys 0-9 give index 0-9; with Shift held 12 is added, giving 12-21.
                    // The view maps this position to a result index, and a pick beyond the current
                    // results is ignored and the key passes through.
                    var index = vk - _keyCodes.Digit0;
                    if (_systemInputService.IsShiftKeyDown)
                        index += 12;

                    if (SuggestionProcessor.Results.Length > SuggestionViewModel.GetSuggestionIndex(index))
                    {
                        AcceptSuggestion(SuggestionViewModel.GetSuggestionIndex(index));
                        e.Cancel = true;
                    }
                }
            }
        }

        public void SaveUsedKeywords()
        {
            if (IsSuggestionEnabled)
                _usedKeywordsStorage.Save(SuggestionProcessor.UsedKeywords);
        }

        public void UpdateFilters(String[] filters)
        {
            if (!IsSuggestionEnabled) return;

            if (this._suspendSuggestion)
                return;

            // Filters are stored even when null; a null or empty result hides the window instead
            // of showing an empty list.
            SuggestionProcessor.Filters = filters;
            if (filters != null)
            {
                SuggestionProcessor.Search();
                int[] results = SuggestionProcessor.Results;
                if (results != null && results.Length > 0)
                {
                    String[] items = new String[results.Length];
                    for (int i = 0; i < items.Length; i++)
                    {
                        items[i] = SuggestionProcessor.GetItem(results[i]);
                    }
                    SuggestionViewModel.SetItems(items);
                    SuggestionViewModel.Show();
                }
                else
                {
                    SuggestionViewModel.Hide();
                }
            }
            else
            {
                SuggestionViewModel.Hide();
            }
        }

        Boolean AcceptSelectedSuggestion()
        {
            if (!IsSuggestionEnabled)
            {
                return false;
            }
            if (this._suspendSuggestion)
            {
                return false;
            }
            if (!SuggestionViewModel.IsVisible)
            {
                return false;
            }
            int SelectedCandidateIndex = SuggestionViewModel.GetSelectedIndex();
            // A negative index means nothing is selected, so the hot key is not cancelled and
            // reaches the application.
            if (SelectedCandidateIndex >= 0)
            {
                AcceptSuggestion(SelectedCandidateIndex);
                return true;
            }
            return false;
        }

        void AcceptSuggestion(Int32 SelectedCandidateIndex)
        {
            // The filter text that produced the chosen result is looked up through B, since
            // several filters can be active at once.
            String text = SuggestionProcessor.Filters[SuggestionProcessor.GetFilterIndex(SelectedCandidateIndex)];
            String text2 = SuggestionProcessor.GetItem(SuggestionProcessor.Results[SelectedCandidateIndex]);

            // Picking a result other than the first records the filter, lower-cased, against that
            // result in the used-keyword counts, so often used words can rank higher later.
            if (SelectedCandidateIndex > 0)
            {
                SuggestionProcessor.RememberKeyword(text.ToLower(), SuggestionProcessor.Results[SelectedCandidateIndex]);
            }
            if (_insertTextEvent != null)
            {
                _insertTextEvent(this, new SuggestionAcceptedEventArgs(text, text2));
            }
        }

        void SuggestionViewModel_IndexSelected(Object sender, SuggestionIndexEventArgs e)
        {
            AcceptSuggestion(e.Index);
        }

        public void HandleMouseMove(MouseHookEventArgs e)
        {
            if (IsSuggestionEnabled // IsSuggestionEnabled != IsSuggestionVisible 
                && SuggestionViewModel.IsVisible)
            {
                // Has suggestion and Mouse pointer under the suggestion window

                if (SuggestionViewModel.HitTest(e.X, e.Y))
                {
                    e.Cancel = true;
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        void OnPropertyChanged(String parameterName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(parameterName));
            }
        }
    }

    public sealed class HotKeyEventArgs : System.ComponentModel.CancelEventArgs
    {
        IEnumerable<IHotKeyItem> _hotKeys;

        public HotKeyEventArgs(
            IEnumerable<IHotKeyItem> hotKeys)
        {
            this.HotKeys = hotKeys;
        }

        public IEnumerable<IHotKeyItem> HotKeys
        {
            get { return _hotKeys; }
            private set { _hotKeys = value; }
        }
    }

    public sealed class KeyInfo
    {
        int _keyCode;
        Char _keyChar;
        Boolean _isModifierKey;
        Boolean _isNumpadKey;

        public KeyInfo(Int32 keyCode, Char keyChar, Boolean isModifierKey, Boolean isNumpadKey)
        {
            this.KeyCode = keyCode;
            this.KeyChar = keyChar;
            this.IsModifierKey = isModifierKey;
            this.IsNumpadKey = isNumpadKey;
        }

        public Int32 KeyCode
        {
            get { return _keyCode; }
            private set { _keyCode = value; }
        }

        public Char KeyChar
        {
            get { return _keyChar; }
            private set { _keyChar = value; }
        }

        public Boolean IsModifierKey
        {
            get { return _isModifierKey; }
            private set { _isModifierKey = value; }
        }

        public Boolean IsNumpadKey
        {
            get { return _isNumpadKey; }
            private set { _isNumpadKey = value; }
        }
    }

    public sealed class KeyInputEventArgs : System.ComponentModel.CancelEventArgs
    {
        KeyInfo _key;
        public KeyInputEventArgs(KeyInfo key)
        {
            this.Key = key;
        }

        public KeyInfo Key
        {
            get
            {
                return _key;
            }
            private set
            {
                _key = value;
            }
        }
    }

    public sealed class HotKeyBinding
    {
        IHotKeyItem _hotKey;
        Func<bool> _action;

        /// <summary>
        /// The parameterless constructor leaves HotKey and Action null; both must be set before the
        /// binding is added, or OnHotKeyPressed will call a null action.
        /// </summary>
        public HotKeyBinding()
        {
        }

        public HotKeyBinding(IHotKeyItem hotKey, Func<bool> action)
        {
            this.HotKey = hotKey;
            this.Action = action;
        }

        public IHotKeyItem HotKey
        {
            get { return _hotKey; }
            set { _hotKey = value; }
        }

        /// <returns>Handled</returns>
        public Func<bool> Action
        {
            get { return _action; }
            set { _action = value; }
        }
    }

    public sealed class UsedKeywordsFileStore : IUsedKeywordsStore
    {
        readonly IFolderProvider _folderProvider;

        public UsedKeywordsFileStore(IFolderProvider folderProvider)
        {
            _folderProvider = folderProvider;
        }

        public void Save(Dictionary<String, List<Int32>> usedKeywords)
        {
            // An empty dictionary writes nothing, so a file left by an earlier save stays as it
            // was instead of being emptied.
            if (usedKeywords.Count == 0) return;

            var filePath = GetFilePath();
            var directory = System.IO.Path.GetDirectoryName(filePath);

            try
            {
                if (!System.IO.Directory.Exists(directory))
                {
                    System.IO.Directory.CreateDirectory(directory);
                }

                // File.Create truncates any existing file; the whole dictionary is rewritten each
                // time. Access and security errors are swallowed below, so a failed save loses
                // only this session's counts.
                using (var fileStream = System.IO.File.Create(filePath))
                {
                    using (var binaryWriter = new System.IO.BinaryWriter(fileStream))
                    {
                        binaryWriter.Write(usedKeywords.Count);
                        foreach (var item in usedKeywords)
                        {
                            binaryWriter.Write(item.Key);
                            binaryWriter.Write(item.Value.Count);
                            foreach (var value in item.Value)
                            {
                                binaryWriter.Write(value);
                            }
                        }
                    }
                }
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (System.Security.SecurityException)
            {
            }
        }
        public void Load(Dictionary<String, List<Int32>> usedKeywords)
        {
            // The dictionary is cleared first, so a missing file leaves it empty rather than
            // keeping entries from an earlier load.
            usedKeywords.Clear();

            var filePath = GetFilePath();
            if (System.IO.File.Exists(filePath))
            {
                using (var fileStream = System.IO.File.OpenRead(filePath))
                {
                    using (var binaryReader = new System.IO.BinaryReader(fileStream))
                    {
                        var num = binaryReader.ReadInt32();
                        for (int i = 1; i <= num; i++)
                        {
                            var list = new List<Int32>();
                            // BinaryReader.ReadString reads the length-prefixed string that
                            // BinaryWriter.Write(String) wrote, so the record order must match
                            // Save exactly: entry count, then per entry key, list count and that
                            // many Int32 values. Dictionary.Add throws on a repeated key, and a
                            // short or damaged file throws EndOfStreamException; neither is caught
                            // here.
                            usedKeywords.Add(binaryReader.ReadString(), list);
                            int num2 = binaryReader.ReadInt32();
                            for (int j = 1; j <= num2; j++)
                            {
                                list.Add(binaryReader.ReadInt32());
                            }
                        }
                    }
                }
            }
        }
        String GetFilePath()
        {
            return System.IO.Path.Combine(_folderProvider.Folder, "Suggestion_UsedKeywords.dat");
        }
    }

    public sealed class VirtualKeyCodes
    {
        public int Escape; public int Backspace; public int Space; public int Tab;
        public int Enter; public int NumpadEnter; public int PageUp; public int PageDown;
        public int Home; public int Down; public int End; public int Up;
        public int Digit0; public int Digit9;
    }

    public sealed class UserFolderProvider : IFolderProvider
    {
        string _folder;

        public UserFolderProvider()
        {
        }

        public String Folder
        {
            get
            {
                // The folder is found once and cached; later reads never touch the disk again.
                if (_folder == null)
                {
                    _folder = FindFolder();
                }
                return _folder;
            }
        }

        String FindFolder()
        {
            String currentDirectory = AppPath.GetDirectory();

            // The portable "User" folder beside the program wins when it already has a settings
            // file; otherwise the per-user folder is used if it has one, and only then is the
            // portable folder created or tested.
            var appDataDirectory = System.IO.Path.Combine(currentDirectory, "User");
            if (System.IO.File.Exists(
                System.IO.Path.Combine(appDataDirectory, "LuaChon.Ini")))
                return appDataDirectory;

            var standbyDirectory = System.IO.Path.Combine(
                            System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "MineLor"),
                            "GoTiengVietFx");

            if (System.IO.File.Exists(
                System.IO.Path.Combine(standbyDirectory, "LuaChon.Ini")))
                return standbyDirectory;

            try
            {
                if (!System.IO.Directory.Exists(appDataDirectory))
                {
                    System.IO.Directory.CreateDirectory(appDataDirectory);
                }
                else
                {
                    // The folder exists but holds no settings file; creating and closing a
                    // throwaway file with DeleteOnClose checks that it is writable without leaving
                    // anything behind. If access is refused the catch falls back to the per-user
                    // application data folder.
                    System.IO.File.Create(
                        System.IO.Path.Combine(appDataDirectory, "LuaChon.Ini"), 1024, System.IO.FileOptions.DeleteOnClose).Close();
                }

                return appDataDirectory;
            }
            catch (UnauthorizedAccessException)
            {
                return standbyDirectory;
            }
        }
    }

    public interface ISuggestionService
    {
        Boolean IsNull { get; }
        Boolean IsSuggestionEnabled { get; set; }
        event EventHandler<SuggestionAcceptedEventArgs> InsertTextEvent;
        void HideSuggestions();
        void HandleKeyDown(KeyInputEventArgs e);
        void SaveUsedKeywords();
        void UpdateFilters(String[] filters);
        void HandleMouseMove(MouseHookEventArgs e);
    }

    public interface IHotKeyFactory
    {
        IHotKeyItem GetSwitchHotKey();
        IHotKeyItem GetDeleteWordHotKey();
        IHotKeyItem GetUndoHotKey();
        IHotKeyItem GetClearStateHotKey();
        IHotKeyItem GetAcceptSuggestionHotKey();
        IHotKeyItem GetToggleMacroHotKey();
        /// <summary>
        /// A hot key for a command outside typing, such as the code-table converter.
        /// </summary>
        IHotKeyItem Create();
    }

    public enum InputMode
    {
        English = 0,
        Vietnamese = 1
    }

    public interface IInputModeSetter
    {
        void SetInputMode(InputMode mode);
    }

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
        VirtualKeyCodes GetKeyCodes();
        void RegisterHotKeys(params IHotKeyItem[] hotKeys);
        event EventHandler<HotKeyEventArgs> HotKeyPressed;
        void SendText(int deleteCount, String text, int flags);
    }

    public interface IUsedKeywordsStore
    {
        void Save(Dictionary<String, List<int>> usedKeywords);
        void Load(Dictionary<String, List<int>> usedKeywords);
    }

    public interface ISuggestionView
    {
        event EventHandler<SuggestionIndexEventArgs> IndexSelected;
        bool IsVisible { get; }
        void Hide();
        void Show();
        bool HitTest(int x, int y);
        void SetItems(string[] items);
        int GetSelectedIndex();
        int GetSuggestionIndex(int index);
        void MoveDown();
        void MoveUp();
        void PageUp();
        void PageDown();
        void ScrollUp();
        void ScrollDown();
        void Open();
        void Close();
    }

    public interface IFolderProvider
    {
        String Folder { get; }
    }
}
