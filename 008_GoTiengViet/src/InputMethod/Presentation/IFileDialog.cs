/*
 * File dialog abstraction; MainViewModel hands it to the converter view model and the macro
 * editor.
 */
namespace InputMethod.Presentation
{
    public interface IFileDialog
    {
        string FileName { get; }

        string Filter { get; set; }

        bool Multiselect { get; set; }

        bool IsSave { get; set; }

        string[] FileNames { get; }

        bool ShowDialog();
    }
}
