/*
 * View model for the macro list. It holds the ObservableCollection of ReplaceRule entries and
 * exposes four commands: the save command passed in, a save-and-close command, and two import
 * commands. Each import shows the shared file dialog, reads the chosen text files with IniFile,
 * and appends one ReplaceRule per setting to Macros. Unikey files are read whole, with ':' between
 * name and value. WinVnKey files can be picked several at a time, are split on '=', and only their
 * "Macro Definitions" section is read. Imports only add rules: existing entries stay and
 * duplicates are not checked.
 */
#region

using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GoTiengViet.Utils;
using GoTiengViet.WPF.ViewModels;
using GoTiengViet.WPF.Views;
using A;
using InputMethod.Presentation;
using MineLor;
using Microsoft.Expression.Interactivity.Core;
using Microsoft.Practices.Composite.Presentation.Commands;
using MineLor.Win32;

#endregion

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class MacrosViewModel : ViewModelBase
    {
        /// <summary>
        /// Macro files are read as settings lines; comments, blank lines and lines without a
        /// separator are left out.
        /// </summary>
        private const IniFile.LoadOptions MacroFileOptions = IniFile.LoadOptions.SkipComments | IniFile.LoadOptions.SkipBlankLines | IniFile.LoadOptions.SkipBareLines;

        /// <summary>
        /// Both imports use this one dialog, so each import sets IsSave, Multiselect and Filter
        /// before showing it instead of relying on earlier settings.
        /// </summary>
        private readonly IFileDialog _fileDialog;
        private readonly ICommand _saveAndCloseCommand;
        private readonly ICommand _saveCommand;
        private ObservableCollection<ReplaceRule> _Macros;

        public MacrosViewModel(ICommand saveCommand, ObservableCollection<ReplaceRule> macros, IFileDialog fileDialog)
        {
            _fileDialog = fileDialog;
            _saveCommand = saveCommand;
            // Set through the property so PropertyChanged is raised; the caller's collection
            // object is stored as is, so imported rules also show up in the caller's reference.
            Macros = macros;
            var saveAndCloseCommand = new CompositeCommand();
            // Executing the composite runs the supplied save command together with the routed
            // Close command.
            saveAndCloseCommand.RegisterCommand(SaveCommand);
            saveAndCloseCommand.RegisterCommand(ApplicationCommands.Close);
            _saveAndCloseCommand = saveAndCloseCommand;
        }

        public ObservableCollection<ReplaceRule> Macros
        {
            get { return _Macros; }
            private set
            {
                // ObservableCollection compares by reference, so assigning the same collection
                // again raises no notification.
                bool canUpdate = !object.Equals(_Macros, value);
                if(canUpdate)
                {
                    _Macros = value;
                    OnPropertyChanged("Macros");
                }
            }
        }

        public ICommand SaveAndCloseCommand
        {
            get { return _saveAndCloseCommand; }
        }

        public ICommand ImportFromUnikeyCommand
        {
            // A new ActionCommand is built every time this property is read.
            get { return new ActionCommand(ImportUnikeyMacroFile); }
        }

        private void ImportUnikeyMacroFile()
        {
            _fileDialog.IsSave = false;
            _fileDialog.Multiselect = false;
            _fileDialog.Filter = "*.txt|*.txt";
            bool result = _fileDialog.ShowDialog();
            if(result)
            {
                // Unikey lines are read as a name and a value split at ':'.
                var unikeyLoader = new IniFile(MacroFileOptions) { EqualSign = ':' };
                var definitionSettings = unikeyLoader.Load(_fileDialog.FileName);
                AddMacros(definitionSettings);
            }
        }

        public ICommand ImportFromWinVnKeyCommand
        {
            get { return new ActionCommand(ImportWinVnMacroFile); }
        }

        public ICommand SaveCommand
        {
            get { return _saveCommand; }
        }

        private void ImportWinVnMacroFile()
        {
            _fileDialog.IsSave = false;
            _fileDialog.Multiselect = true;
            _fileDialog.Filter = "*.txt|*.txt";
            bool result = _fileDialog.ShowDialog();
            if(result)
            {
                var winVnLoader = new IniFile(MacroFileOptions) { EqualSign = '=' };
                foreach(var file in _fileDialog.FileNames)
                {
                    // Only the "Macro Definitions" section of each file is loaded.
                    var definitionSettings = winVnLoader.LoadNode(file, "Macro Definitions");
                    // A null section is skipped, so the remaining selected files are still read.
                    if(definitionSettings != null) AddMacros(definitionSettings);
                }
            }
        }

        private void AddMacros(Node definitionSettings)
        {
            foreach(Setting definition in definitionSettings.Settings)
            {
                // Each value is cast to string, so a setting whose value is not a string throws
                // and stops the import partway.
                Macros.Add(new ReplaceRule(definition.Name, (string)definition.Value));
            }
        }
    }
}
