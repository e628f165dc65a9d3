/*
 * Backs the code-map converter screen. It holds the clipboard-based converter, the source and
 * destination file paths and some view flags, and turns button commands into converter calls. The
 * outcome of each call is reported as a tray balloon. File selection goes through the injected
 * dialog. Conversion reads its maps from the converter object, so the maps must be chosen before
 * the commands run.
 */
using System;
using System.Windows.Input;
using InputMethod.Presentation;
using Microsoft.Expression.Interactivity.Core;
using GoTiengViet.Core;
using GoTiengViet.Platform;
using GoTiengViet.WPF.Services;
using GoTiengViet.Win32;
using MineLor;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// Options for code map conversion; properties marked SettingMember or SettingProperty are
    /// written to and read from the INI file by OptionsStorage.
    /// </summary>
    public sealed class ConverterViewModel : ViewModelBase
    {
        private readonly IFileDialog fileDialogService;
        private readonly IMessageNotifier mainBalloonService;

        public ConverterViewModel( IFileDialog fileDialogService, IMessageNotifier mainBalloonService )
        {
            this.fileDialogService = fileDialogService;
            this.mainBalloonService = mainBalloonService;
            // The converter is created once and its setter is private, so the settings storage
            // fills this instance in place rather than replacing it.
            Converter = new PlatformClipboard();
        }

        #region Properties

        [SettingProperty]
        public PlatformClipboard Converter {
            get;
            private set;
        }

        string[] m_CodeMapNames;

        public string[] CodeMapNames {
            get { return m_CodeMapNames; }
            set {
                // Compared by reference, so assigning a new array that holds the same names still
                // raises a change.
                if (ReferenceEquals(m_CodeMapNames, value) == false) {
                    m_CodeMapNames = value;
                    OnPropertyChanged("CodeMapNames");
                }
            }
        }

        #region Advanced Options Utilities

        bool m_IsAdvancedOptionsVisible;

        [SettingMember]
        public bool IsAdvancedOptionsVisible {
            get { return m_IsAdvancedOptionsVisible; }
            set {
                if (Object.Equals(m_IsAdvancedOptionsVisible, value) == false) {
                    m_IsAdvancedOptionsVisible = value;
                    OnPropertyChanged("IsAdvancedOptionsVisible");
                }
            }
        }
        
        #endregion
        #region Convert Option Utilities

        bool m_IsConvertFile;

        [SettingMember]
        public bool IsConvertFile
        {
            get { return m_IsConvertFile; }
            set
            {
                if (Object.Equals(m_IsConvertFile, value) == false)
                {
                    m_IsConvertFile = value;
                    OnPropertyChanged("IsConvertFile");
                }
            }
        }


        string m_SourceFile;

        [SettingMember]
        public string SourceFile {
            get { return m_SourceFile; }
            set {
                // Strings are compared by reference here, so an equal but separate string instance
                // still raises a change event.
                if (ReferenceEquals(m_SourceFile, value) == false) {
                    m_SourceFile = value;
                    OnPropertyChanged("SourceFile");
                }
            }
        }

        string m_DestinationFile;

        [SettingMember]
        public string DestinationFile {
            get { return m_DestinationFile; }
            set {
                if (ReferenceEquals(m_DestinationFile, value) == false) {
                    m_DestinationFile = value;
                    OnPropertyChanged("DestinationFile");
                }
            }
        }
        #endregion
        #endregion

        #region Commands

        #region Convert Commands

        /// <summary>
        /// Each command getter builds a new ActionCommand on every read, so a binding gets a fresh
        /// object each time it reads the property.
        /// </summary>
        public ICommand SwapCodeMapCommand {
            get { return new ActionCommand(new Action(ExecuteSwapCodeMapCommand)); }
        }

        public ICommand DetectSourceCodeMapCommand
        {
            get { return new ActionCommand(new Action(ExecuteDetectSourceCodeMapCommand)); }
        }

        public ICommand ConvertCommand
        {
            get { return new ActionCommand(new Action(ExecuteConvertCommand)); }
        }

        public ICommand SelectSourceFileCommand
        {
            get { return new ActionCommand(new Action(ExecuteSelectSourceFileCommand)); }
        }

        public ICommand SelectDestinationFileCommand
        {
            get { return new ActionCommand(new Action(ExecuteSelectDestinationFileCommand)); }
        }

        /// <summary>
        /// The dialog service is shared by both select commands, so every option is set again
        /// before each show. The filter has two entries: text files and a plain star pattern.
        /// </summary>
        void ExecuteSelectSourceFileCommand()
        {
            fileDialogService.IsSave = false;
            fileDialogService.Multiselect = false;
            fileDialogService.Filter = "*.txt|*.txt|*|*";
            if (fileDialogService.ShowDialog() == true)
            {
                // Only an accepted dialog changes the path; cancelling keeps the previous value.
                SourceFile = fileDialogService.FileName;
            }
        }

        void ExecuteSelectDestinationFileCommand()
        {
            fileDialogService.IsSave = true;
            fileDialogService.Multiselect = false;
            fileDialogService.Filter = "*.txt|*.txt|*|*";
            if (fileDialogService.ShowDialog() == true)
            {
                DestinationFile = fileDialogService.FileName;
            }
        }

        void ExecuteDetectSourceCodeMapCommand() {
            // Only the source map is set to the detected one; the destination stays as chosen.
            Converter.SoureCodeMap = Converter.DetectClipboardCodeMap();
            // The balloon shows the detected map name as its text.
            mainBalloonService.ShowBalloon("Bảng mã tìm được", Converter.SoureCodeMap, BalloonIcon.Info);
        }

        /// <summary>
        /// Chooses file or clipboard conversion by IsConvertFile. A missing file shows the
        /// exception message. Any other failure shows the attempted pair, as "source -&gt;
        /// destination", so the user sees which conversion failed.
        /// </summary>
        void ExecuteConvertCommand() {
            try {
				if (IsConvertFile)
				{
					Converter.ConvertFile(SourceFile, DestinationFile);
				}
				else
				{
					Converter.Convert();
				}
                mainBalloonService.ShowBalloon("Đã chuyển mã xong", String.Format("{0} -> {1}", Converter.SoureCodeMap, Converter.DestinationCodeMap), BalloonIcon.Info);
            }
            catch (System.IO.FileNotFoundException ex) {
                mainBalloonService.ShowBalloon("Chuyển mã bị lỗi", ex.Message, BalloonIcon.Error);
            }
            catch (Exception) {
                mainBalloonService.ShowBalloon("Chuyển mã bị lỗi", String.Format("{0} -> {1}", Converter.SoureCodeMap, Converter.DestinationCodeMap), BalloonIcon.Error);
            }
        }

		/// <summary>
		/// Public clipboard-only counterpart of the convert command. It ignores IsConvertFile and
		/// reports every failure with the map pair.
		/// </summary>
		public void Convert()
		{
			try
			{
				Converter.Convert();
				mainBalloonService.ShowBalloon("Đã chuyển mã xong", String.Format("{0} -> {1}", Converter.SoureCodeMap, Converter.DestinationCodeMap), BalloonIcon.Info);
			}
			catch (Exception)
			{
				mainBalloonService.ShowBalloon("Chuyển mã bị lỗi", String.Format("{0} -> {1}", Converter.SoureCodeMap, Converter.DestinationCodeMap), BalloonIcon.Error);
			}
		}
        /// <summary>
        /// Swaps through a temporary because the converter exposes the two maps as separate
        /// properties; running it twice restores the original order.
        /// </summary>
        void ExecuteSwapCodeMapCommand() {
            string sourceCodeMap = Converter.DestinationCodeMap;
            Converter.DestinationCodeMap = Converter.SoureCodeMap;
            Converter.SoureCodeMap = sourceCodeMap;
        }
        #endregion

        #endregion
    }
}
