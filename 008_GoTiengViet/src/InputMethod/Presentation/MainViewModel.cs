/*
 * Holds the typing settings the user can change and sends each change straight into the
 * TypingController: the active key map, the code map, the custom syllables and the macros.
 * Properties marked with the setting attributes are filled by OptionsStorage.RestoreOptions in the
 * constructor, and App writes them back under the same key. Commands open editor windows through
 * launcher interfaces and pass them copies or view models; when an editor's command runs, the
 * result is written to the key map or macro store and loaded into the controller again. Other
 * commands toggle state, exit, reset settings with a restart, or restart elevated, releasing the
 * single-instance mutex first.
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using A;
    using GoTiengViet.Utils;
    using GoTiengViet.Win32;
    using GoTiengViet.WPF.ViewModels;
    using MineLor;
    using MineLor.ViewModelSupports;
    using MineLor.Win32;
    using VietnameseInput;

    public sealed class MainViewModel : ViewModelBase
    {
        private readonly IMainWindowController _mainWindowController;

        private readonly IMacroEditorLauncher _macroEditorLauncher;
        private readonly IAboutWindowLauncher _aboutWindowLauncher;
        private readonly ICodeMapConverterLauncher _codeMapConverterLauncher;
        private readonly IFileDialog _fileDialog;
        private readonly IMessageNotifier _messageNotifier;
        private readonly IKeyMapStore _keyMapStore;
        private readonly IKeyMapManagerLauncher _keyMapManagerLauncher;
        private readonly IMacroStore _macroStore;
        private readonly OptionsStorage _optionsStorage;

        /// <summary>
        /// One storage object is shared with the converter view model, so both look up code maps in
        /// the same place.
        /// </summary>
        private readonly BangMaMutable _codeMapStorage;

        // ReSharper disable InconsistentNaming
        private string _activeKeyMap;
        private string _activeCodeMap;
        private string _customMiddleFinalSyllables;
        // ReSharper restore InconsistentNaming

        private string[] _keyMapNames;
        private string _activeKeyMapDescription;

        private string[] _codeMapNames;
        /// <summary>
        /// Equals compares array references here, so every new array from the store raises a
        /// change, even if its names are the same.
        /// </summary>
        public string[] KeyMapNames
        {
            get { return this._keyMapNames; }
            private set
            {
                var changed = !Equals(this._keyMapNames, value);
                if (changed)
                {
                    this._keyMapNames = value;
                    this.OnPropertyChanged("KeyMapNames");
                }
            }
        }

        [SettingMember]
        public string ActiveKeyMap
        {
            get { return this._activeKeyMap; }
            // Unlike the other setters, this one has no change check: it always raises the change
            // and reloads the map, so setting the same name again applies edits made to that map.
            set
            {
                this._activeKeyMap = value;
                this.OnPropertyChanged("ActiveKeyMap");
                this.SetActiveKeyMap();
            }
        }

        /// <summary>
        /// Looks the name up in the store. A null result sends the setter to "Telex 2", which calls
        /// this method again with that name. On success the description text and the processor's
        /// key map are updated together.
        /// </summary>
        private void SetActiveKeyMap()
        {
            var keymap = this._keyMapStore.GetKeyMap(this._activeKeyMap);
            if (keymap == null)
            {
                this.ActiveKeyMap = "Telex 2";
                return;
            }

            this.ActiveKeyMapDescription = GoTiengVietUtils.ToString(keymap);
            this.InputMethodService.InputProcessor.KeyMap = keymap;
        }

        public string ActiveKeyMapDescription
        {
            get { return this._activeKeyMapDescription; }
            private set
            {
                var changed = !Equals(this._activeKeyMapDescription, value);
                if (changed)
                {
                    this._activeKeyMapDescription = value;
                    this.OnPropertyChanged("ActiveKeyMapDescription");
                }
            }
        }

        public string[] CodeMapNames
        {
            get { return this._codeMapNames; }
            private set
            {
                var changed = !Equals(this._codeMapNames, value);
                if (changed)
                {
                    this._codeMapNames = value;
                    this.OnPropertyChanged("CodeMapNames");
                }
            }
        }

        [SettingMember]
        public string ActiveCodeMap
        {
            get { return this._activeCodeMap; }
            set
            {
                this._activeCodeMap = value;
                this.OnPropertyChanged("ActiveCodeMap");

                // There is no change check, so the code map is looked up and given to the
                // controller on every set.
                var codeMap = this._codeMapStorage.GetBangMa(value);
                this.InputMethodService.CodeMap = codeMap;
            }
        }

        [SettingMember]
        public string CustomMiddleFinalSyllables
        {
            // ReSharper disable ConvertPropertyToExpressionBody
            get { return this._customMiddleFinalSyllables; }
            // The composer gets the value first; if SetCustomWords throws, the field is not
            // changed and no change is raised.
            set
            {
                this.InputMethodService.InputProcessor.SyllableComposer.SetCustomWords(value);
                this._customMiddleFinalSyllables = value;
                this.OnPropertyChanged("CustomMiddleFinalSyllables");
            }
            // ReSharper restore ConvertPropertyToExpressionBody
        }

        private bool _isAdvancedOptionsVisible;
        [SettingMember]
        public bool IsAdvancedOptionsVisible
        {
            get { return this._isAdvancedOptionsVisible; }
            set
            {
                var changed = !Equals(this._isAdvancedOptionsVisible, value);
                if (changed)
                {
                    this._isAdvancedOptionsVisible = value;
                    this.OnPropertyChanged("IsAdvancedOptionsVisible");
                }
            }
        }

        private VisibleTabsViewModel _visibleTabsViewModel;
        [SettingProperty]
        public VisibleTabsViewModel VisibleTabsViewModel
        {
            get { return this._visibleTabsViewModel; }
            private set
            {
                var changed = !Equals(this._visibleTabsViewModel, value);
                if (changed)
                {
                    this._visibleTabsViewModel = value;
                    this.OnPropertyChanged("VisibleTabsViewModel");
                }
            }
        }

        private ConverterViewModel _codeMapConverterViewModel;
        [SettingProperty]
        public ConverterViewModel CodeMapConverterViewModel
        {
            get { return this._codeMapConverterViewModel; }
            private set
            {
                var changed = !Equals(this._codeMapConverterViewModel, value);
                if (changed)
                {
                    this._codeMapConverterViewModel = value;
                    this.OnPropertyChanged("CodeMapConverterViewModel");
                }
            }
        }

        private TypingController _inputMethodService;
        [SettingProperty]
        public TypingController InputMethodService
        {
            get { return this._inputMethodService; }
            private set
            {
                var changed = !Equals(this._inputMethodService, value);
                if (changed)
                {
                    this._inputMethodService = value;
                    this.OnPropertyChanged("InputMethodService");
                }
            }
        }

        /// <summary>
        /// Turns typing off while a program without Unicode input is in front.
        /// </summary>
        [SettingProperty]
        public IProcessWatcher ProcessWatcher { get; private set; }

        private IHotKeyItem _convertCodeMapHotKey;
        [SettingMember]
        public IHotKeyItem ConvertCodeMapHotKey
        {
            get { return this._convertCodeMapHotKey; }
            private set
            {
                var changed = !Equals(this._convertCodeMapHotKey, value);
                if (changed)
                {
                    this._convertCodeMapHotKey = value;
                    this.OnPropertyChanged("ConvertCodeMapHotKey");
                }
            }
        }

        public MainViewModel(
            TypingController inputMethodService,
            IMainWindowController mainWindowController,
            IMacroEditorLauncher macroEditorLauncher,
            IAboutWindowLauncher aboutWindowLauncher,
            ICodeMapConverterLauncher codeMapConverterLauncher,
            IFileDialog fileDialog,
            IMessageNotifier messageNotifier,
            IKeyMapStore keyMapStore,
            IKeyMapManagerLauncher keyMapManagerLauncher,
            IMacroStore macroStore,
            OptionsStorage optionsStorage,
            IHotKeyFactory hotKeyFactory,
            IProcessWatcher processWatcher)
        {
            this.ProcessWatcher = processWatcher;
            // Created before CodeMapNames and the converter view model read from it.
            this._codeMapStorage = BangMa.GetBangMaStorage(null);
            this._keyMapManagerLauncher = keyMapManagerLauncher;
            this._macroStore = macroStore;
            this._optionsStorage = optionsStorage;

            this._mainWindowController = mainWindowController;
            this._keyMapStore = keyMapStore;
            this._macroEditorLauncher = macroEditorLauncher;
            this._aboutWindowLauncher = aboutWindowLauncher;
            this._codeMapConverterLauncher = codeMapConverterLauncher;
            this._fileDialog = fileDialog;
            this._messageNotifier = messageNotifier;
            // This must be set before RestoreOptions runs, because the ActiveKeyMap, ActiveCodeMap
            // and CustomMiddleFinalSyllables setters use it.
            this.InputMethodService = inputMethodService;

            // Read once here; after this, only SaveCustomKeyMaps reloads the names.
            this.KeyMapNames = this._keyMapStore.GetKeyMapNames();

            this.CodeMapNames = this._codeMapStorage.GetCodeMapList();

            // Stored macros go straight to the processor, and the macro editor later works on
            // clones of this array.
            this.InputMethodService.InputProcessor.Macros = this._macroStore.GetMacros();

            this.VisibleTabsViewModel = new VisibleTabsViewModel();

            this.CodeMapConverterViewModel = new ConverterViewModel(this._fileDialog, this._messageNotifier);
            // The converter gets the same name array instead of reading the storage again.
            this.CodeMapConverterViewModel.CodeMapNames = this.CodeMapNames;
            this.CodeMapConverterViewModel.Converter.CodeMapStorage = this._codeMapStorage;

            // The hotkey is created and bound to the controller before the options are restored.
            this.ConvertCodeMapHotKey = hotKeyFactory.Create();

            // Hotkey dùng chung chuyển đổi bảng mã
            this.InputMethodService.AddHotKey(new HotKeyBinding(
                this.ConvertCodeMapHotKey,
                () =>
                    {
                        this.CodeMapConverterViewModel.Convert();
                        return true;
                    }));

            // When RestoreOptions returns false, the defaults go through the setters, which load
            // "Telex 2" and "Unicode" into the controller and turn typing on.
            if (!this._optionsStorage.RestoreOptions(this, "MainWindowViewModel"))
            {
                this.ActiveKeyMap = "Telex 2";
                this.ActiveCodeMap = "Unicode";
                this.InputMethodService.IsEnabled = true;
            }
        }


        private void ShowKeyMapManagementHandler()
        {
            // Only custom key map names (from the repository's custom list) are editable. The full
            // list is passed separately as the maps to import keys from.
            var keymaps = this.ConvertKeyMapDictionaryToViewModel(this._keyMapStore.GetCustomKeyMapNames());
            var allKeyMaps = this.ConvertKeyMapDictionaryToViewModel(this._keyMapStore.GetKeyMapNames());

            // When the window's view model runs this command, the edited custom maps are saved and
            // the active map is applied again, so changes to the map in use take effect at once.
            var command = new Microsoft.Expression.Interactivity.Core.ActionCommand(() =>
            {
                this.SaveCustomKeyMaps(keymaps);
                this.SetActiveKeyMap();
            });
            // The launcher is given a window that already has its view model.
            var window = new GoTiengViet.Views.KeyMapManagementWindow
            {
                DataContext = new GoTiengViet.ViewModels.KeyMapManagementWindowViewModel(allKeyMaps, keymaps, command)
            };
            this._keyMapManagerLauncher.Launch(window);
        }

        /// <summary>
        /// Reads each named map from the store, in the order the names come, and builds one
        /// MapDefinitionViewModel with one MapKeyViewModel per key.
        /// </summary>
        private ObservableCollection<MapDefinitionViewModel> ConvertKeyMapDictionaryToViewModel(IEnumerable<string> names)
        {
            var keyMapsCollection = new ObservableCollection<MapDefinitionViewModel>();
            foreach (var name in names)
            {
                var keys = this._keyMapStore.GetKeyMap(name);
                var keyMapCollection = new ObservableCollection<MapKeyViewModel>();
                foreach (var key in keys)
                {
                    keyMapCollection.Add(new MapKeyViewModel(key.Key, key.Value));
                }

                keyMapsCollection.Add(new MapDefinitionViewModel { Name = name, Keys = keyMapCollection });
            }

            return keyMapsCollection;
        }

        /// <summary>
        /// Builds the full set of custom maps and hands it to the store in one call. An empty name
        /// is replaced with "Không tên" on the view model itself before it is used.
        /// </summary>
        private void SaveCustomKeyMaps(IEnumerable<MapDefinitionViewModel> keymaps)
        {
            var keyMapsByName = new Dictionary<string, Dictionary<char, KeyFunctionValue>>();
            foreach (var keymap in keymaps)
            {
                if (string.IsNullOrEmpty(keymap.Name))
                {
                    keymap.Name = "Không tên";
                }

                var name = keymap.Name;
                var index = 0;
                // Repeated names get a numbered suffix. For three maps named "Test", the third one
                // tries "Test", then "Test (1)", and is saved as "Test (2)".
                while (keyMapsByName.ContainsKey(name))
                {
                    index += 1;
                    name = string.Format("{0} ({1})", keymap.Name, index);
                }

                var keyFunctions = new Dictionary<char, KeyFunctionValue>();
                foreach (var key in keymap.Keys)
                {
                    // Dictionary.Add throws on a repeated key, so a char may appear only once in
                    // each map.
                    keyFunctions.Add(key.Char, key.Function);
                }

                keyMapsByName.Add(name, keyFunctions);
            }
            this._keyMapStore.SaveKeyMaps(keyMapsByName);
            // Names are read again from the store, so KeyMapNames includes the maps just saved.
            this.KeyMapNames = this._keyMapStore.GetKeyMapNames();
        }

        private void ShowCodeMapConverter()
        {
            this._codeMapConverterLauncher.Launch(this.CodeMapConverterViewModel);
        }

        private void ShowMacroEditor()
        {
            // The editor works on clones, so the live macros stay unchanged until the command
            // runs.
            var macros = new ObservableCollection<ReplaceRule>(this.InputMethodService.InputProcessor.Macros.Select(n => n.Clone()));
            var command = new Microsoft.Expression.Interactivity.Core.ActionCommand(() =>
            {
                // Macros that fail IsValid are discarded, both for the live processor and for
                // what is stored.
                this.InputMethodService.InputProcessor.Macros =
                    macros.Where(n => n.IsValid()).ToArray();

                // The store gets the same filtered array that the processor now holds.
                this._macroStore.SetMacros(this.InputMethodService.InputProcessor.Macros);
            });
            this._macroEditorLauncher.Launch(new MacrosViewModel(command, macros, this._fileDialog));
        }

        /// <summary>
        /// Each read of a command property like this one creates a new ActionCommand.
        /// </summary>
        public System.Windows.Input.ICommand ToggleOptionsModeCommand
        {
            get
            {
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => this.IsAdvancedOptionsVisible = !this.IsAdvancedOptionsVisible);
            }
        }

        public System.Windows.Input.ICommand ExitCommand
        {
            get
            {
                // Shutdown without a code exits with 0, so App.OnExit also saves settings.
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => System.Windows.Application.Current.Shutdown());
            }
        }

        public System.Windows.Input.ICommand ShowMainWindowCommand
        {
            get
            {
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => this._mainWindowController.ShowMainWindow());
            }
        }

        public System.Windows.Input.ICommand ToggleMainWindowVisibilityCommand
        {
            get
            {
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => this._mainWindowController.ToggleMainWindow());
            }
        }

        public System.Windows.Input.ICommand ToggleInputMethodServiceCommand
        {
            get
            {
                // Flips IsEnabled on the controller; the defaults path in the constructor also
                // sets it to true.
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => this.InputMethodService.IsEnabled = !this.InputMethodService.IsEnabled);
            }
        }

        public System.Windows.Input.ICommand ShowAboutCommand
        {
            get
            {
                // The controller's window is passed as owner of the about window.
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() => this._aboutWindowLauncher.Launch(this._mainWindowController.Window));
            }
        }

        public System.Windows.Input.ICommand EditMacrosCommand
        {
            get { return new Microsoft.Expression.Interactivity.Core.ActionCommand(this.ShowMacroEditor); }
        }

        public System.Windows.Input.ICommand CodeMapConverterCommand
        {
            get { return new Microsoft.Expression.Interactivity.Core.ActionCommand(this.ShowCodeMapConverter); }
        }

        public System.Windows.Input.ICommand KeyMapManagementCommand
        {
            get { return new Microsoft.Expression.Interactivity.Core.ActionCommand(this.ShowKeyMapManagementHandler); }
        }

        public System.Windows.Input.ICommand ResetPreferencesCommand
        {
            get
            {
                // The exit code 1 tells App.OnExit not to write settings, so the values held in
                // memory do not overwrite the defaults just restored. The mutex is released before
                // the start so the new process can take it.
                return new Microsoft.Expression.Interactivity.Core.ActionCommand(() =>
                {
                    // Xóa cấu hình (có thể xóa file để được kết quả tương tự nhưng phiền hơn)
                    this._optionsStorage.RestoreDefaultOptions();

                    // Gửi lệnh khởi động lại, sau khi nhường quyền chạy cho tiến trình mới
                    SingleInstance<App>.Release();
                    System.Diagnostics.Process.Start(System.Reflection.Assembly.GetEntryAssembly().Location, "/ShowMainWindow");

                    // Thoát (không lưu cấu hình trong bộ nhớ)
                    System.Windows.Application.Current.Shutdown(1);
                });
            }
        }

        public System.Windows.Input.ICommand RestartElevatedCommand
        {
            get
            {
                // Offered only on Windows major version 6 or later when ProcessElevation reports a
                // Limited elevation type.
                return new ActionCommand(
                    () =>
                    {
                        // The "runas" verb, used with UseShellExecute, asks Windows to start the
                        // executable from AppPath.GetLocation elevated.
                        var startInfo = new System.Diagnostics.ProcessStartInfo
                        {
                            FileName = AppPath.GetLocation(),
                            UseShellExecute = true,
                            WorkingDirectory = Environment.CurrentDirectory,
                            Verb = "runas"
                        };
                        // The mutex is released before the start so the elevated process can take
                        // it. If Start throws, for example when the elevation prompt is declined,
                        // the mutex is taken back and this process keeps running.
                        try
                        {
                            SingleInstance<App>.Release();
                            System.Diagnostics.Process.Start(startInfo);
                        }
                        catch (Exception)
                        {
                            SingleInstance<App>.Acquire(App.SingleInstanceMutexName);
                            return;
                        }

                        // Thoát (không lưu cấu hình trong bộ nhớ)
                        System.Windows.Application.Current.Shutdown();
                    },
                    () => Environment.OSVersion.Version.Major >= 6 && ProcessElevation.GetElevationType() == ElevationType.Limited);
            }
        }

        /// <summary>
        /// App calls this on the timer and on exit. Used keywords are saved only when the service
        /// exists and is enabled.
        /// </summary>
        public void SaveState()
        {
            var suggestionService = this.InputMethodService.SuggestionService;
            if (suggestionService != null && suggestionService.IsSuggestionEnabled)
            {
                suggestionService.SaveUsedKeywords();
            }
        }

        /// <summary>
        /// Checks or changes the startup registration on every access, using the mutex's name and
        /// the "/AutoRun" argument, so nothing is cached in this class.
        /// </summary>
        public bool IsAutoRun
        {
            get
            {
                return StartupRegistry.IsRegistered("GoTiengVietFx", System.Reflection.Assembly.GetEntryAssembly().Location, "/AutoRun");
            }

            set
            {
                StartupRegistry.SetRegistered("GoTiengVietFx", value, System.Reflection.Assembly.GetEntryAssembly().Location, "/AutoRun");
            }
        }
    }
}
