using Microsoft.Win32;

namespace GoTiengViet.WPF.Services
{
    /// <summary>
    /// Implementation of <see cref="IFileDialogService"/> that uses the standard <see cref="OpenFileDialog"/> and 
    /// <see cref="SaveFileDialog"/> classes.
    /// </summary>
    public sealed class FileDialogService : IFileDialogService, InputMethod.Presentation.IFileDialog
    {
        #region Fields & Properties

        /// <summary>
        /// Gets or sets the file name for dialog.
        /// </summary>
        /// <value>The file name for dialog.</value>
        public string FileName { get; private set; }

        /// <summary>
        /// Gets or sets multiple file name for dialog.
        /// </summary>
        /// <value>The multiple file name for dialog.</value>
        public string[] FileNames { get; private set; }

        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter.</value>
        public string Filter { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [multiselect].
        /// </summary>
        /// <value><c>true</c> if [multiselect]; otherwise, <c>false</c>.</value>
        public bool Multiselect { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is save.
        /// </summary>
        /// <value><c>true</c> if this instance is save; otherwise, <c>false</c>.</value>
        public bool IsSave { get; set; }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FileDialogService"/> class.
        /// </summary>
        public FileDialogService()
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Displays a file dialog.
        /// </summary>
        /// <returns>True if the user presses ok else false</returns>
        public bool ShowDialog()
        {
            // Picks the dialog type from IsSave each call, so callers set IsSave, Multiselect and
            // Filter before every ShowDialog.
            FileDialog dialog;
            if (IsSave == true)
            {
                dialog = new SaveFileDialog();
            }
            else
            {
                dialog = new OpenFileDialog();
                ((OpenFileDialog) dialog).Multiselect = Multiselect;
            }
            dialog.Filter = Filter;
            // ShowDialog returns a nullable bool; a null result counts as cancel.
            bool result = dialog.ShowDialog()
                ?? false;
            // On cancel FileName and FileNames keep the values from the last accepted dialog, so
            // read them only after a true result.
            if (result == true)
            {
                FileName = dialog.FileName;
                FileNames = dialog.FileNames;
            }
            return result;
        }

        #endregion
    }
}
