/*
 * Backs a window for editing key maps: the user picks a map, types a character and sets a key
 * function in draft fields, and commands copy that draft into the map or change the map's keys.
 * The draft character drives selection. Setting EditingKeyChar looks the character up in
 * SelectedKeyMap. A found key loads its function into the draft, while no match leaves SelectedKey
 * null, which enables adding rather than replacing. Import copies keys from a second map. Saving
 * goes to the injected command, which SaveAndCloseCommand pairs with ApplicationCommands.Close.
 */
#region

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using A;
using GoTiengViet.Core;
using GoTiengViet.WPF.ViewModels;
using MineLor;
using MineLor.ViewModelSupports;
using Microsoft.Practices.Composite.Presentation.Commands;
using ApplicationCommands = System.Windows.Input.ApplicationCommands;
using ICommand = System.Windows.Input.ICommand;

#endregion

namespace GoTiengViet.ViewModels
{
    public sealed class KeyMapManagementWindowViewModel : ViewModelBase
    {
        private MapDefinitionViewModel selectedKeyMap;
        private MapKeyViewModel selectedKey;
        private ObservableCollection<MapDefinitionViewModel> keyMaps;
        private ObservableCollection<MapDefinitionViewModel> customKeyMaps;

        /// <summary>
        /// The collections are stored as given, not copied, so keys added, replaced or removed in
        /// their maps are seen by the caller that passed them in.
        /// </summary>
        public KeyMapManagementWindowViewModel(ObservableCollection<MapDefinitionViewModel> keyMaps,
                                               ObservableCollection<MapDefinitionViewModel> customKeyMaps,
                                               ICommand saveCommand)
        {
            KeyMaps = keyMaps;
            CustomKeyMaps = customKeyMaps;

            SaveCommand = saveCommand;
            // Prism's CompositeCommand executes every registered command and can execute only when
            // all of them can, so save-and-close is disabled whenever SaveCommand is.
            SaveAndCloseCommand = new CompositeCommand();
            SaveAndCloseCommand.RegisterCommand(SaveCommand);
            SaveAndCloseCommand.RegisterCommand(ApplicationCommands.Close);

            // Each ActionCommand pairs an action with its Can predicate below. Add and Replace
            // never apply together, since CanAddKey needs SelectedKey null and CanReplaceKey needs
            // it set.
            RemoveKeyCommand = new ActionCommand(RemoveSelectedKey, CanRemoveSelectedKey);
            ClearKeysCommand = new ActionCommand(ClearKeys, CanClearKeys);
            ImportKeyMapCommand = new ActionCommand(ImportKeys, CanImportKeys);
            AddKeyCommand = new ActionCommand(AddKey, CanAddKey);
            ReplaceKeyCommand = new ActionCommand(ReplaceKey, CanReplaceKey);
        }

        public ObservableCollection<MapDefinitionViewModel> KeyMaps
        {
            get { return keyMaps; }
            private set
            {
                if (!Equals(keyMaps, value))
                {
                    keyMaps = value;
                    OnPropertyChanged("KeyMaps");
                }
            }
        }

        public ObservableCollection<MapDefinitionViewModel> CustomKeyMaps
        {
            get { return customKeyMaps; }
            private set
            {
                if (!Equals(customKeyMaps, value))
                {
                    customKeyMaps = value;
                    OnPropertyChanged("CustomKeyMaps");
                }
            }
        }

        public MapDefinitionViewModel SelectedKeyMap
        {
            get { return selectedKeyMap; }
            set
            {
                selectedKeyMap = value;
                OnPropertyChanged("SelectedKeyMap");
                // There is no equality check, so even re-setting the same map repeats this lookup.
                // Switching maps keeps the typed character and selects the new map's key for it,
                // or null when that map has none.
                SelectedKey = FindKey(editingKeyChar);
            }
        }

        /// <summary>
        /// Source map for ImportKeys; keys are only read from it.
        /// </summary>
        public MapDefinitionViewModel SelectedImportKeyMap
        {
            get { return importingKeyMap; }
            set
            {
                if (!Equals(importingKeyMap, value))
                {
                    importingKeyMap = value;
                    OnPropertyChanged("SelectedImportKeyMap");
                }
            }
        }

        public MapKeyViewModel SelectedKey
        {
            get { return selectedKey; }
            set
            {
                if (!ReferenceEquals(selectedKey, value))
                {
                    selectedKey = value;
                    OnPropertyChanged("SelectedKey");
                    // Only a non-null key is copied into the draft; setting null leaves the draft
                    // as it was, so the typed character and function survive a removal or a failed
                    // lookup.
                    if (selectedKey != null)
                    {
                        // This re-enters the EditingKeyChar setter, but it does not recurse,
                        // because SelectedKey.Char already equals the new value there.
                        EditingKeyChar = selectedKey.Char;
                        EditingBasicKeyFunction = selectedKey.Function.BasicKeyFunction;
                        EditingStringValue = selectedKey.Function.StringValue;
                        EditingUseStringValue = selectedKey.Function.UseStringValue;
                    }
                }
            }
        }

        public BasicKeyFunction EditingBasicKeyFunction
        {
            get { return editingBasicKeyFunction; }
            set
            {
                if (!Equals(editingBasicKeyFunction, value))
                {
                    editingBasicKeyFunction = value;
                    OnPropertyChanged("EditingBasicKeyFunction");
                }
            }
        }

        public string EditingStringValue
        {
            get { return editingStringValue; }
            set
            {
                if (!Equals(editingStringValue, value))
                {
                    editingStringValue = value;
                    OnPropertyChanged("EditingStringValue");
                }
            }
        }

        public bool EditingUseStringValue
        {
            get { return editingUseStringValue; }
            set
            {
                if (!Equals(editingUseStringValue, value))
                {
                    editingUseStringValue = value;
                    OnPropertyChanged("EditingUseStringValue");
                }
            }
        }

        public char EditingKeyChar
        {
            get { return editingKeyChar; }
            set
            {
                editingKeyChar = value;
                OnPropertyChanged("EditingKeyChar");
                // Example: with 'a' in the map, typing 'a' selects that key and loads its function
                // into the draft. Typing 'q', which is absent, then sets SelectedKey to null while
                // the draft keeps the function from 'a', ready for AddKey.
                if ((SelectedKey == null) || (SelectedKey.Char != editingKeyChar))
                {
                    SelectedKey = FindKey(editingKeyChar);
                }
            }
        }

        /// <summary>
        /// Keys whose character already exists in the target map are skipped, so the target keeps
        /// its own assignments. The added keys are copies, so editing one leaves the source map alone.
        /// </summary>
        private void ImportKeys()
        {
            foreach (var key in SelectedImportKeyMap.Keys)
            {
                if (!SelectedKeyMap.Keys.Any(x => x.Char == key.Char))
                {
                    SelectedKeyMap.Keys.Add(new MapKeyViewModel(key.Char, key.Function));
                }
            }

            // An imported key may match the draft character; looking it up again selects it, which
            // switches the commands from Add to Replace.
            if (SelectedKey == null)
            {
                SelectedKey = FindKey(editingKeyChar);
            }
        }

        /// <summary>
        /// CanAddKey lets this run only when SelectedKey is null, which the EditingKeyChar setter
        /// leaves when the map has no key with the draft character. Selecting the new key
        /// afterwards enables Replace and Remove instead of Add.
        /// </summary>
        private void AddKey()
        {
            var key = new MapKeyViewModel(EditingKeyChar, GetFunction());
            SelectedKeyMap.Keys.Add(key);
            SelectedKey = key;
        }

        /// <summary>
        /// Writes the draft onto the selected key in place; GetFunction builds a new
        /// KeyFunctionValue, so the key and the draft fields share no object.
        /// </summary>
        private void ReplaceKey()
        {
            SelectedKey.Char = EditingKeyChar;
            SelectedKey.Function = GetFunction();
        }

        /// <summary>
        /// editingKeyChar starts as '\0', the default of char, so Add and Replace stay disabled
        /// until a character has been entered.
        /// </summary>
        private bool IsValidKeyChar()
        {
            return EditingKeyChar != '\0';
        }

        /// <summary>
        /// Linear scan returning the first key with the character; null when no map is selected or
        /// no key matches.
        /// </summary>
        private MapKeyViewModel FindKey(char c)
        {
            if (SelectedKeyMap == null)
            {
                return null;
            }
            foreach (var key in SelectedKeyMap.Keys)
            {
                if (key.Char == c)
                {
                    return key;
                }
            }

            return null;
        }

        /// <summary>
        /// Snapshot of the three draft function fields, built fresh on each call.
        /// </summary>
        private KeyFunctionValue GetFunction()
        {
            var func = new KeyFunctionValue();
            func.BasicKeyFunction = EditingBasicKeyFunction;
            func.StringValue = EditingStringValue;
            func.UseStringValue = EditingUseStringValue;
            return func;
        }

        #region AddRemove

        public ICommand ImportKeyMapCommand
        {
            get { return importKeyMapCommand; }
            private set
            {
                if (!Equals(importKeyMapCommand, value))
                {
                    importKeyMapCommand = value;
                    OnPropertyChanged("ImportKeyMapCommand");
                }
            }
        }

        public ICommand RemoveKeyCommand
        {
            get { return removeKeyCommand; }
            private set
            {
                if (!Equals(removeKeyCommand, value))
                {
                    removeKeyCommand = value;
                    OnPropertyChanged("RemoveKeyCommand");
                }
            }
        }

        public ICommand ClearKeysCommand
        {
            get { return clearKeysCommand; }
            private set
            {
                if (!Equals(clearKeysCommand, value))
                {
                    clearKeysCommand = value;
                    OnPropertyChanged("ClearKeysCommand");
                }
            }
        }

        public ICommand AddKeyCommand
        {
            get { return addKeyCommand; }
            private set
            {
                if (!Equals(addKeyCommand, value))
                {
                    addKeyCommand = value;
                    OnPropertyChanged("AddKeyCommand");
                }
            }
        }

        public ICommand ReplaceKeyCommand
        {
            get { return replaceKeyCommand; }
            private set
            {
                if (!Equals(replaceKeyCommand, value))
                {
                    replaceKeyCommand = value;
                    OnPropertyChanged("ReplaceKeyCommand");
                }
            }
        }

        /// <summary>
        /// The editing fields keep their values after removal; SelectedKey is reset to null, so
        /// the draft can be added again.
        /// </summary>
        private void RemoveSelectedKey()
        {
            SelectedKeyMap.Keys.Remove(SelectedKey);
            SelectedKey = null;
        }

        private bool CanRemoveSelectedKey()
        {
            return SelectedKey != null;
        }

        /// <summary>
        /// Empties the selected map in place. The draft stays, so its character can be added
        /// straight back.
        /// </summary>
        private void ClearKeys()
        {
            SelectedKeyMap.Keys.Clear();
            SelectedKey = null;
        }

        private bool CanClearKeys()
        {
            return SelectedKeyMap != null;
        }

        /// <summary>
        /// Both maps are needed, because keys are read from one and added to the other. If both are
        /// the same map, every key is skipped as already present.
        /// </summary>
        private bool CanImportKeys()
        {
            return SelectedImportKeyMap != null && SelectedKeyMap != null;
        }

        private bool CanAddKey()
        {
            return SelectedKey == null && SelectedKeyMap != null && IsValidKeyChar();
        }

        private bool CanReplaceKey()
        {
            return SelectedKey != null && IsValidKeyChar();
        }

        #endregion

        #region Save

        /// <summary>
        /// Draft fields bound to the editor; they reach a key only through AddKey or ReplaceKey.
        /// </summary>
        private char editingKeyChar;
        private ICommand saveCommand;
        private MapDefinitionViewModel importingKeyMap;
        private ICommand importKeyMapCommand;
        private string editingStringValue;
        private bool editingUseStringValue;
        private BasicKeyFunction editingBasicKeyFunction;
        private ICommand removeKeyCommand;
        private ICommand clearKeysCommand;
        private ICommand addKeyCommand;
        private ICommand replaceKeyCommand;
        private CompositeCommand saveAndCloseCommand;

        public ICommand SaveCommand
        {
            get { return saveCommand; }
            private set
            {
                if (!Equals(saveCommand, value))
                {
                    saveCommand = value;
                    OnPropertyChanged("SaveCommand");
                }
            }
        }

        public CompositeCommand SaveAndCloseCommand
        {
            get { return saveAndCloseCommand; }
            private set
            {
                if (!Equals(saveAndCloseCommand, value))
                {
                    saveAndCloseCommand = value;
                    OnPropertyChanged("SaveAndCloseCommand");
                }
            }
        }

        #endregion
    }
}
