namespace GoTiengViet.WPF.Services
{
    /// <summary>
    /// An interface for displaying open/save file dialogs.
    /// </summary>
    public interface IFileDialogService
    {
        /// <summary>
        /// Gets or sets the file name for dialog.
        /// </summary>
        /// <value>The file name for dialog.</value>
        string FileName { get; }
        /// <summary>
        /// Gets or sets multiple file name for dialog.
        /// </summary>
        /// <value>The multiple file name for dialog.</value>
        string[] FileNames { get; }
        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter.</value>
        string Filter { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether [multiselect].
        /// </summary>
        /// <value><c>true</c> if [multiselect]; otherwise, <c>false</c>.</value>
        bool Multiselect { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is save.
        /// </summary>
        /// <value><c>true</c> if this instance is save; otherwise, <c>false</c>.</value>
        bool IsSave { get; set; }
        /// <summary>
        /// Displays a file dialog.
        /// </summary>
        /// <returns>True if the user presses ok else false</returns>
        bool ShowDialog();
    }
}
