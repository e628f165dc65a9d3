using A;
using GoTiengViet.Core;
using MineLor;
using System;
using System.ComponentModel;
using System.Linq;

namespace VietnameseInput
{
    public sealed class SuggestionService : ISuggestionService, INotifyPropertyChanged
    {
        readonly ISystemInputService _systemInputService;
        public event EventHandler<SuggestionAcceptedEventArgs> InsertTextEvent;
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
            // 24 results; with a limit of 12 all results fit the F1-F12 keys, so the paging keys
            // below are skipped.
            SuggestionProcessor.MaxNumberOfResults = 24;
            _systemInputService = systemInputService;

            _keyCodes = systemInputService.GetKeyCodes();
            _usedKeywordsStorage = usedKeywordsStorage;

            _systemInputService.MouseWheel += OnMouseWheel;
            AcceptSuggestionHotKey = hotKeyFactory.GetAcceptSuggestionHotKey();

            _systemInputService.RegisterHotKeys(this.AcceptSuggestionHotKey);
            _systemInputService.HotKeyPressed += OnHotKeyPressed;

            CompoundWordDictionaryProvider = compoundWordDictionaryProvider;
            SuggestionViewModel = suggestionView;
        }

        public Boolean IsNull
        {
            get { return false; }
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
                        // If the dictionary cannot be loaded, _isSuggestionEnabled stays false,
                        // and the check below then skips the change notification because the
                        // requested value was not reached.
                        if (CompoundWordDictionaryProvider.LoadDictionary())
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
            if (IsSuggestionEnabled) // enabled does not mean the window is visible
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
            if (IsSuggestionEnabled // enabled does not mean the window is visible
                &&
                SuggestionViewModel.IsVisible)
            {
                SuggestionViewModel.Hide();
            }
        }

        public void HandleKeyDown(KeyInputEventArgs e)
        {
            if (IsSuggestionEnabled // enabled does not mean the window is visible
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
                else if (vk.IsBetween(_keyCodes.FirstSuggestionKey, _keyCodes.LastSuggestionKey))
                {
                    // F1 to F12 give index 0-11; with Shift held 12 is added, giving 12-23.
                    // The view maps this position to a result index, and a pick beyond the current
                    // results is ignored and the key passes through.
                    var index = vk - _keyCodes.FirstSuggestionKey;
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
            int selectedIndex = SuggestionViewModel.GetSelectedIndex();
            // A negative index means nothing is selected, so the hot key is not cancelled and
            // reaches the application.
            if (selectedIndex >= 0)
            {
                AcceptSuggestion(selectedIndex);
                return true;
            }
            return false;
        }

        void AcceptSuggestion(Int32 selectedIndex)
        {
            // The filter text that produced the chosen result is looked up through GetFilterIndex, since
            // several filters can be active at once.
            String pickedFilter = SuggestionProcessor.Filters[SuggestionProcessor.GetFilterIndex(selectedIndex)];
            String pickedText = SuggestionProcessor.GetItem(SuggestionProcessor.Results[selectedIndex]);

            // Picking a result other than the first records the filter, lower-cased, against that
            // result in the used-keyword counts, so often used words can rank higher later.
            if (selectedIndex > 0)
            {
                SuggestionProcessor.RememberKeyword(pickedFilter.ToLower(), SuggestionProcessor.Results[selectedIndex]);
            }
            if (InsertTextEvent != null)
            {
                InsertTextEvent(this, new SuggestionAcceptedEventArgs(pickedFilter, pickedText));
            }
        }

        void SuggestionViewModel_IndexSelected(Object sender, SuggestionIndexEventArgs e)
        {
            AcceptSuggestion(e.Index);
        }

        public void HandleMouseMove(MouseHookEventArgs e)
        {
            if (IsSuggestionEnabled // enabled does not mean the window is visible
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

        void OnPropertyChanged(String propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
